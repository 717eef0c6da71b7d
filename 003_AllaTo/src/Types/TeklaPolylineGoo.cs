/*
 * Wraps a Tekla ControlLine or ControlPolycurve as Grasshopper data and converts it to and from
 * Rhino and Tekla geometry. CastFrom turns two-point input into a ControlLine and longer point
 * runs into a ControlPolycurve, passing anything unmatched to the base conversions. CastTo
 * extracts the points of either kind through GeometryHelper and rebuilds Rhino lines, vectors,
 * curves or planes from them. ToString, TypeName and TypeDescription report on the wrapped object
 * and fall back to ControlPolycurve when it is empty.
 */
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using AllaTo.Tools;
using TeklaGeometry = Tekla.Structures.Geometry3d;
using TeklaModel = Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaPolylineGoo : TeklaModelObjectGoo
    {
        public TeklaPolylineGoo()
            : base()
        {
        }

        public TeklaPolylineGoo(TeklaModel.ModelObject controlPolyline)
            : base(controlPolyline)
        {
            Value = controlPolyline;
        }

        // Inherited Conversion works for: LineSegment, PolyLine, Polycurve, Polygon.
        // Inherited Conversion works for: GH_Line, GH_Curve.LinearCurves.
        public override bool CastFrom(object source)
        {
            // GH_Line
            if (source is GH_Line)
            {
                // Endpoints are converted to Tekla points through GeometryHelper; the resulting
                // ControlLine is only built here and not inserted into the model.
                TeklaGeometry.Point fromPt = GeometryHelper.GetTeklaPoint((source as GH_Line).Value.From);
                TeklaGeometry.Point toPt = GeometryHelper.GetTeklaPoint((source as GH_Line).Value.To);
                Value = new TeklaModel.ControlLine(new TeklaGeometry.LineSegment(fromPt, toPt), false);
                return true;
            }

            // GH_Curve LinearCurve
            if (source is GH_Curve && (source as GH_Curve).Value.IsLinear())
            {
                TeklaGeometry.Point fromPt = GeometryHelper.GetTeklaPoint((source as GH_Curve).Value.PointAtStart);
                TeklaGeometry.Point toPt = GeometryHelper.GetTeklaPoint((source as GH_Curve).Value.PointAtEnd);
                Value = new TeklaModel.ControlLine(new TeklaGeometry.LineSegment(fromPt, toPt), false);
                return true;
            }

            // GH_Curve Polyline
            if (source is GH_Curve && (source as GH_Curve).Value.IsPolyline())
            {
                // The curve is turned into a Rhino polyline and each vertex converted, giving one
                // ControlPolycurve through all of its vertices.
                IEnumerable<TeklaGeometry.Point> points = (source as GH_Curve).Value.ToPolyline(0, 0, 0, 0).ToPolyline()
                    .Select(p => GeometryHelper.GetTeklaPoint(p));
                Value = new TeklaModel.ControlPolycurve(new TeklaGeometry.Polycurve(new TeklaGeometry.PolyLine(points)));
                return true;
            }

            // LineSegment
            if (source is TeklaGeometry.LineSegment)
            {
                Value = new TeklaModel.ControlLine(source as TeklaGeometry.LineSegment, false);
                return true;
            }

            // PolyLine
            if (source is TeklaGeometry.PolyLine)
            {
                // More than two points give a ControlPolycurve; otherwise only the first two
                // points are used to build a ControlLine.
                if ((source as TeklaGeometry.PolyLine).Points.Count > 2)
                    Value = new TeklaModel.ControlPolycurve(new TeklaGeometry.Polycurve(source as TeklaGeometry.PolyLine));
                else
                    Value = new TeklaModel.ControlLine(new TeklaGeometry.LineSegment((TeklaGeometry.Point)(source as TeklaGeometry.PolyLine).Points[0], (TeklaGeometry.Point)(source as TeklaGeometry.PolyLine).Points[1]), false);
                return true;
            }

            // Polycurve
            if (source is TeklaGeometry.Polycurve && GeometryHelper.IsPolyLine(source as TeklaGeometry.Polycurve))
            {
                Value = new TeklaModel.ControlPolycurve(source as TeklaGeometry.Polycurve);
                return true;
            }

            // Polygon
            if (source is TeklaModel.Polygon)
            {
                IEnumerable<TeklaGeometry.Point> points = (source as TeklaModel.Polygon).Points.Cast<TeklaGeometry.Point>();
                Value = new TeklaModel.ControlPolycurve(new TeklaGeometry.Polycurve(new TeklaGeometry.PolyLine(points)));
                return true;
            }

            // ControlLine
            if (source is TeklaModel.ControlLine)
            {
                // Existing control objects are stored by reference rather than copied, so later
                // changes to the source object also show in this value.
                Value = (source as TeklaModel.ControlLine);
                return true;
            }

            // ControlPolycurve
            if (source is TeklaModel.ControlPolycurve && GeometryHelper.IsPolyLine((source as TeklaModel.ControlPolycurve).Geometry))
            {
                Value = (source as TeklaModel.ControlPolycurve);
                return true;
            }

            return base.CastFrom(source);
        }

        // Inherited Conversion works for: GH_Curve, GH_Line, GH_Vector, IGH_GeometricGoo.
        // Inherited Conversion works for: GH_Curve.LinearCurves
        public override bool CastTo<Q>(ref Q target)
        {
            List<Rhino.Geometry.Point3d> points;

            // A ControlLine gives exactly two points; any other value is left to the base cast.
            if (Value is TeklaModel.ControlLine)
                points = new TeklaGeometry.Point[] { (Value as TeklaModel.ControlLine).Line.StartPoint, (Value as TeklaModel.ControlLine).Line.EndPoint }
                    .Select(p => GeometryHelper.GetRhinoPoint(p)).ToList();
            else if (Value is TeklaModel.ControlPolycurve)
                points = GeometryHelper.GetPolylinePoints((Value as TeklaModel.ControlPolycurve).Geometry)
                    .Select(p => GeometryHelper.GetRhinoPoint(p)).ToList();
            else
                return base.CastTo<Q>(ref target);

            // GH_Line
            if (typeof(GH_Line).IsAssignableFrom(typeof(Q)) && points.Count == 2)
            {
                // Reached only with exactly two points, so a ControlPolycurve with more vertices
                // skips to the curve conversions below.
                target = (Q)(object)new GH_Line(new Rhino.Geometry.Line(points[0], points[1]));
                return true;
            }

            // GH_Vector
            if (typeof(GH_Vector).IsAssignableFrom(typeof(Q)) && points.Count == 2)
            {
                // The vector runs from the end point back to the start: a line from (0,0,0) to
                // (1000,0,0) gives (-1000,0,0).
                target = (Q)(object)new GH_Vector(new Rhino.Geometry.Vector3d(points[0] - points[1]));
                return true;
            }

            //GH_Curve (as Polyline)
            if (typeof(GH_Curve).IsAssignableFrom(typeof(Q)))
            {
                // Any point count works here: the points form a polyline that is converted to a
                // NURBS curve.
                target = (Q)(object)new GH_Curve(new Rhino.Geometry.Polyline(points).ToNurbsCurve());
                return true;
            }

            if (typeof(Grasshopper.Kernel.Types.GH_Plane).IsAssignableFrom(typeof(Q)))
            {
                // If RhinoCommon finds no plane for the curve, the method continues with the
                // remaining checks.
                if (new Rhino.Geometry.Polyline(points).ToNurbsCurve().TryGetPlane(out Plane plane))
                {
                    target = (Q)(object)new GH_Plane(plane);
                    return true;
                }
            }

            //IGH_GeometricGoo (As Polyline Curve)
            if (typeof(IGH_GeometricGoo).IsAssignableFrom(typeof(Q)))
            {
                // Errors while building the curve are swallowed so that the cast can still fall
                // back to the base implementation.
                try
                {
                    target = (Q)(object)new GH_Curve(new Rhino.Geometry.Polyline(points).ToNurbsCurve());
                    return true;
                }
                catch
                {
                }
            }

            return base.CastTo<Q>(ref target);
        }

        public override string ToString()
        {
            if (Value == null) return "No value";
            if (Value is TeklaModel.ControlLine)
                return "Line(L:" + (Value as TeklaModel.ControlLine).Line.Length().ToString("0.##") + " mm)";
            else if (Value is TeklaModel.ControlPolycurve) return "Polyline curve";
            else return base.ToString();
        }

        public override string TypeDescription
        {
            get
            {
                // An empty value still reports ControlPolycurve as its type.
                if (Value == null) return typeof(TeklaModel.ControlPolycurve).ToString();
                return Value.GetType().ToString();
            }
        }

        public override string TypeName
        {
            get
            {
                if (Value == null) return typeof(TeklaModel.ControlPolycurve).ToShortString();
                return Value.GetType().ToShortString();
            }
        }
    }
}
