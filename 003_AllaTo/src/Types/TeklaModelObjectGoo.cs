/*
 * Defines a Grasshopper goo that wraps any Tekla ModelObject. Casting in accepts a ModelObject
 * directly. Casting out turns six construction-object types (arc, circle, line, plane, point and
 * polycurve) into the matching Grasshopper geometry goo, built from their Rhino geometry, and
 * leaves everything else to GH_Goo. ToString, TypeName and TypeDescription report the wrapped
 * object's runtime type, and ToString shows the Type member for beams, polybeams and contour
 * plates.
 */
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaModelObjectGoo : GH_Goo<Tekla.Structures.Model.ModelObject>
    {
        public TeklaModelObjectGoo()
        {
        }

        /// <summary>
        /// A null modelObject is accepted. ToString then returns No value and the type properties
        /// fall back to ModelObject.
        /// </summary>
        public TeklaModelObjectGoo(Tekla.Structures.Model.ModelObject modelObject) : base(modelObject)
        {
            Value = modelObject;
        }

        public override IGH_Goo Duplicate()
        {
            // It returns this instance rather than a copy, so every duplicate shares the same
            // ModelObject reference. Any change made through one duplicate is seen by all of them.
            return this;
        }

        public override bool IsValid
        {
            // It always reports valid, even when Value is null.
            get { return true; }
        }

        public override bool CastFrom(object source)
        {
            // Any ModelObject subtype is accepted here. All other sources fall through to GH_Goo's
            // own cast.
            if (source is Tekla.Structures.Model.ModelObject)
            {
                Value = source as Tekla.Structures.Model.ModelObject;
                return true;
            }
            return base.CastFrom(source);
        }

        public override bool CastTo<Q>(ref Q target)
        {
            // This branch is entered only when the requested target is a goo type. Non-goo targets
            // go straight to the base cast.
            if (typeof(IGH_Goo).IsAssignableFrom(typeof(Q)))
            {
                IGH_Goo goo = null;
                if (Value is Tekla.Structures.Model.ControlArc)
                {
                    goo = new GH_Arc((Value as Tekla.Structures.Model.ControlArc).Geometry.GetRhinoArc());
                    // The temporary goo first tries to cast itself into the target. If that fails,
                    // it asks the target to cast from it. When the target is null, the ?. yields
                    // null, which is not equal to true, so the result is false.
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
                if (Value is Tekla.Structures.Model.ControlCircle)
                {
                    goo = new GH_Circle((Value as Tekla.Structures.Model.ControlCircle).GetRhinoCircle());
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
                if (Value is Tekla.Structures.Model.ControlLine)
                {
                    goo = new GH_Line((Value as Tekla.Structures.Model.ControlLine).Line.GetRhinoLine());
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
                if (Value is Tekla.Structures.Model.ControlPlane)
                {
                    goo = new GH_Plane((Value as Tekla.Structures.Model.ControlPlane).Plane.GetRhinoPlane());
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
                if (Value is Tekla.Structures.Model.ControlPoint)
                {
                    goo = new GH_Point((Value as Tekla.Structures.Model.ControlPoint).Point.GetRhinoPoint());
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
                if (Value is Tekla.Structures.Model.ControlPolycurve)
                {
                    goo = new GH_Curve((Value as Tekla.Structures.Model.ControlPolycurve).Geometry.GetRhinoPolyCurve());
                    return (goo as IGH_Goo).CastTo(out target) || (target as IGH_Goo)?.CastFrom(goo) == true;
                }
            }
            // This is reached for non-goo targets and for model objects that are not one of the
            // six construction types.
            return base.CastTo(ref target);
        }

        public override string ToString()
        {
            if (Value == null) return "No value";
            if (Value is Tekla.Structures.Model.Beam)
            {
                // For these three types the object's Type is shown, passed through the ToTitleCase
                // extension, instead of the class name.
                return (Value as Tekla.Structures.Model.Beam).Type.ToTitleCase();
            }
            if (Value is Tekla.Structures.Model.PolyBeam)
            {
                return (Value as Tekla.Structures.Model.PolyBeam).Type.ToTitleCase();
            }
            if (Value is Tekla.Structures.Model.ContourPlate)
            {
                return (Value as Tekla.Structures.Model.ContourPlate).Type.ToTitleCase();
            }
            // Every other object shows its runtime type through the ToShortString extension.
            return Value.GetType().ToShortString();
        }

        public override string TypeDescription
        {
            get
            {
                // With no value, the declared ModelObject type is reported so the description
                // still names a type. TypeName does the same with the short form.
                if (Value == null)
                    return typeof(Tekla.Structures.Model.ModelObject).ToString();
                return Value.GetType().ToString();
            }
        }

        public override string TypeName
        {
            get
            {
                if (Value == null)
                    return typeof(Tekla.Structures.Model.ModelObject).ToShortString();
                return Value.GetType().ToShortString();
            }
        }
    }
}
