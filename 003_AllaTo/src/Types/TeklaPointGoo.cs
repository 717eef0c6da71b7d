/*
 * Narrows TeklaModelObjectGoo to Tekla ControlPoint values. Casting in from a Grasshopper point or
 * a Tekla geometry point creates a new ControlPoint and inserts it into the Tekla model
 * immediately. A cast therefore changes the model, and nothing in this class commits that change.
 * An existing ControlPoint is wrapped as it is. Casting out produces a GH_Plane at the point with
 * a world-Z normal, or a GH_Point for other geometric targets. Any other target is left to the
 * base class.
 */
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaPointGoo : TeklaModelObjectGoo
    {
        public TeklaPointGoo()
        {
        }

        public TeklaPointGoo(Tekla.Structures.Model.ControlPoint point) : base(point)
        {
            Value = point;
        }

        public override IGH_Goo Duplicate()
        {
            // Like the base class, it returns the same instance, so duplicates share one
            // ControlPoint.
            return this;
        }

        public override bool CastFrom(object source)
        {
            if (source is Grasshopper.Kernel.Types.GH_Point)
            {
                var sourcePoint = new Tekla.Structures.Model.ControlPoint((source as Grasshopper.Kernel.Types.GH_Point).Value.GetTeklaPoint());
                // The insert happens inside the cast. Casting the same source twice inserts two
                // separate points into the model.
                sourcePoint.Insert();
                Value = sourcePoint;
                return true;
            }
            if (source is Tekla.Structures.Geometry3d.Point)
            {
                // A Tekla geometry point is wrapped in a new ControlPoint and inserted the same
                // way as a Grasshopper point, with no conversion step needed.
                var sourcePoint = new Tekla.Structures.Model.ControlPoint(source as Tekla.Structures.Geometry3d.Point);
                sourcePoint.Insert();
                Value = sourcePoint;
                return true;
            }
            if (source is Tekla.Structures.Model.ControlPoint)
            {
                // An existing ControlPoint is taken as it is, with no insert, so it stays the same
                // model object.
                Value = source as Tekla.Structures.Model.ControlPoint;
                return true;
            }
            return base.CastFrom(source);
        }

        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(GH_Plane).IsAssignableFrom(typeof(Q)))
            {
                // Value must be a ControlPoint, because the as-cast is dereferenced directly. The
                // plane is always horizontal: its origin is the point and its normal is (0, 0, 1).
                target = (Q)(object)new GH_Plane(new Rhino.Geometry.Plane(((Value as Tekla.Structures.Model.ControlPoint).Point).GetRhinoPoint(),
                    new Rhino.Geometry.Vector3d(0, 0, 1)));
                return true;
            }
            // Any other geometric target that can hold a GH_Point receives the point.
            if (typeof(IGH_GeometricGoo).IsAssignableFrom(typeof(Q)) && typeof(Q).IsAssignableFrom(typeof(Grasshopper.Kernel.Types.GH_Point)))
            {
                // Because the plane check runs first, a GH_Plane target never reaches this branch.
                target = (Q)(object)new Grasshopper.Kernel.Types.GH_Point(((Value as Tekla.Structures.Model.ControlPoint).Point).GetRhinoPoint());
                return true;
            }
            return base.CastTo<Q>(ref target);
        }

        public override string ToString()
        {
            if (Value == null) return "No value";
            // It shows the Tekla point's own string form, not a type name.
            return (Value as Tekla.Structures.Model.ControlPoint).Point.ToString();
        }

        public override string TypeDescription
        {
            get
            {
                // With no value it reports ControlPoint rather than ModelObject, so an empty point
                // goo still names the point type.
                if (Value == null)
                    return typeof(Tekla.Structures.Model.ControlPoint).ToString();
                return Value.GetType().ToString();
            }
        }

        public override string TypeName
        {
            get
            {
                if (Value == null)
                    return typeof(Tekla.Structures.Model.ControlPoint).ToShortString();
                return Value.GetType().ToShortString();
            }
        }
    }
}
