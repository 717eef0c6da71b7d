/*
 * Wraps a Tekla ControlLine as Grasshopper data and converts it to and from Rhino line geometry.
 * CastFrom builds a ControlLine from a GH_Line, a linear GH_Curve or a LineSegment and inserts it
 * into the model as part of the cast. An existing ControlLine is wrapped as it is. CastTo reads
 * the two endpoints and returns a line, direction vector, NURBS curve or plane, and passes other
 * targets to the base class.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Tekla.Structures.Geometry3d;
using Point = Tekla.Structures.Geometry3d.Point; using Plane = Rhino.Geometry.Plane;

namespace AllaTo.Types
{
    public class TeklaLineGoo : TeklaModelObjectGoo
    {
        public TeklaLineGoo() : base() { }

        public TeklaLineGoo(ControlLine line) : base(line)
        {
            Value = line;
        }
        public override bool CastFrom(object source)
        {
            if (source is GH_Line)
            {
                Point p1 = GeometryHelper.GetTeklaPoint((source as GH_Line).Value.From);
                Point p2 = GeometryHelper.GetTeklaPoint((source as GH_Line).Value.To);

                // Every cast from geometry inserts a new control line into the model instead of
                // reusing an existing one.
                var line = new ControlLine(new LineSegment(p1, p2), false);
                line.Insert();
                Value = line;
                return true;
            }
            else if (source is GH_Curve && (source as GH_Curve).Value.IsLinear())
            {
                // Only curves that pass IsLinear reach this branch, and the segment runs from
                // their start point to their end point.
                Point p1 = GeometryHelper.GetTeklaPoint((source as GH_Curve).Value.PointAtStart);
                Point p2 = GeometryHelper.GetTeklaPoint((source as GH_Curve).Value.PointAtEnd);

                var curve = new ControlLine(new LineSegment(p1, p2), false);
                curve.Insert();
                Value = curve;
                return true;
            }
            else if (source is LineSegment)
            {
                var line = new ControlLine(source as LineSegment, false);
                line.Insert();
                Value = line;
                return true;
            }
            else if (source is ControlLine)
            {
                // An existing ControlLine is wrapped without another Insert.
                Value = (source as ControlLine);
                return true;
            }
            
            return base.CastFrom(source);
        }
        public override bool CastTo<Q>(ref Q target)
        {
            // The endpoints are read before the target type is checked, so every CastTo call
            // expects Value to hold a ControlLine.
            var p1 = GeometryHelper.GetRhinoPoint((Value as ControlLine).Line.StartPoint);
            var p2 = GeometryHelper.GetRhinoPoint((Value as ControlLine).Line.EndPoint);
            if (typeof(GH_Line).IsAssignableFrom(typeof(Q)))
            {
                target = (Q)(object)(new GH_Line(new Line(p1, p2)));
                return true;
            }
            if (typeof(GH_Vector).IsAssignableFrom(typeof(Q)))
            {
                // The vector runs from start to end; for example, a line from (0,0,0) to (3,4,0)
                // gives (3,4,0).
                target = (Q)(object)(new GH_Vector(new Vector3d(p2 - p1)));
                return true;
            }
            if (typeof(GH_Curve).IsAssignableFrom(typeof(Q)))
            {
                target = (Q)(object)(new GH_Curve(new Line(p1, p2).ToNurbsCurve()));
                return true;
            }
            if (typeof(GH_Plane).IsAssignableFrom(typeof(Q)))
            {
                // The plane has its origin at the start point and its normal along the line's
                // direction.
                target = (Q)(object)(new GH_Plane(new Plane(p1, new Vector3d(p2 - p1))));
                return true;
            }
            // Any other geometric target gets a GH_Line. If the cast to Q throws, the exception is
            // swallowed and the base class is tried.
            if (typeof(IGH_GeometricGoo).IsAssignableFrom(typeof(Q)))
            {
                try
                {
                    target = (Q)(object)(new GH_Line(new Line(p1, p2)));
                    return true;
                }
                catch
                {
                }
            }
            return base.CastTo(ref target);
        }
        public override string ToString()
        {
            if (Value == null)
            {
                return "No value";
            }
            // The length is formatted with at most two decimals; for example, 5 prints "Line(L:5
            // mm)" and 1234.567 prints "Line(L:1234.57 mm)".
            return "Line(L:" + (Value as ControlLine).Line.Length().ToString("0.##") + " mm)";
        }
        public override string TypeDescription
        {
            get
            {
                if (Value == null)
                {
                    // With no value, the ControlLine type is still reported.
                    return typeof(ControlLine).ToString();
                }
                return Value.GetType().ToString();
            }
        }
        public override string TypeName
        {
            get
            {
                if (Value == null)
                {
                    return typeof(ControlLine).ToShortString();
                }
                return Value.GetType().ToShortString();
            }
        }
    }
}
