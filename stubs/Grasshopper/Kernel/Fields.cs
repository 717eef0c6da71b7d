// Stand-in for the host SDK's vector fields: charges and forces, their sum, and field lines traced through it.
using System;
using System.Collections.Generic;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Collections;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public enum GH_DifferentialSolver { Euler, RK2, RK3, RK4 }

    public partial interface IGH_FieldElement
    {
        /// <summary>The element's force at a point: zero outside its limits, Unset where it is singular.</summary>
        Vector3d Force(Point3d point);
        IGH_FieldElement Duplicate();
    }

    /// <summary>What every element shares: an optional box outside which it has no force.</summary>
    public abstract partial class GH_FieldElement : IGH_FieldElement
    {
        public bool IsLimited { get; set; }
        public Box Limits { get; set; } = Box.Unset;
        public Vector3d Force(Point3d point) => IsLimited && !Limits.Contains(point) ? Vector3d.Zero : ForceAt(point);
        protected abstract Vector3d ForceAt(Point3d point);
        public IGH_FieldElement Duplicate() => (IGH_FieldElement)MemberwiseClone();
    }

    /// <summary>Pushes away from its location (pulls if the charge is negative), falling with distance to the power Decay.</summary>
    public partial class GH_PointCharge : GH_FieldElement
    {
        public Point3d Location { get; set; }
        public double Charge { get; set; } = 1.0;
        public double Decay { get; set; } = 2.0;
        protected override Vector3d ForceAt(Point3d point)
        {
            var v = point - Location;
            double d = v.Length;
            return d > 0 ? v * (Charge / Math.Pow(d, Decay + 1)) : Vector3d.Unset;
        }
    }

    /// <summary>A uniformly charged segment (Charge per unit length), its inverse-square force integrated along it.</summary>
    public partial class GH_LineCharge : GH_FieldElement
    {
        public Line Segment { get; set; }
        public double Charge { get; set; } = 1.0;
        protected override Vector3d ForceAt(Point3d point)
        {
            double len = Segment.Length;
            if (!Segment.IsValid) return Vector3d.Unset;
            var u = Segment.UnitTangent;
            var w = point - Segment.From;
            double x = w * u;
            w -= x * u;
            double r = w.Length, a = Math.Sqrt(x * x + r * r), b = Math.Sqrt((x - len) * (x - len) + r * r);
            if (a == 0 || b == 0 || (r == 0 && x >= 0 && x <= len)) return Vector3d.Unset;
            var f = u * (Charge * (1 / b - 1 / a));
            return r > 0 ? f + w * (Charge / (r * r) * (x / a - (x - len) / b)) : f;
        }
    }

    /// <summary>Turns about the plane's Z axis within Radius: Strength at the axis, falling to zero at the rim with the power Decay.</summary>
    public partial class GH_SpinForce : GH_FieldElement
    {
        public Plane Plane { get; set; } = Plane.WorldXY;
        public double Strength { get; set; } = 1.0;
        public double Radius { get; set; } = 1.0;
        public double Decay { get; set; } = 2.0;
        protected override Vector3d ForceAt(Point3d point)
        {
            var w = point - Plane.Origin;
            w -= (w * Plane.ZAxis) * Plane.ZAxis;
            double r = w.Length;
            if (r == 0 || r >= Radius) return Vector3d.Zero;
            return Vector3d.CrossProduct(Plane.ZAxis, w) * (Strength * Math.Pow(1 - r / Radius, Decay) / r);
        }
    }

    /// <summary>The same force everywhere: the chord's vector.</summary>
    public partial class GH_VectorForce : GH_FieldElement
    {
        public Line Chord { get; set; }
        protected override Vector3d ForceAt(Point3d point) => Chord.Direction;
    }

    /// <summary>A field: the sum of its elements.</summary>
    public partial class GH_Field : GH_Goo<List<IGH_FieldElement>>
    {
        public GH_Field() { m_value = new List<IGH_FieldElement>(); }
        public List<IGH_FieldElement> Elements => m_value;
        public override bool IsValid => m_value != null;
        public override string TypeName => "Field";
        public override string TypeDescription => "A vector field";
        public override IGH_Goo Duplicate()
        {
            var f = new GH_Field();
            foreach (var e in m_value) f.Elements.Add(e.Duplicate());
            return f;
        }
        public override string ToString() => $"Field ({m_value.Count} element{(m_value.Count == 1 ? "" : "s")})";

        /// <summary>The summed force at a point; Unset where any element is singular.</summary>
        public Vector3d TensorAt(Point3d point)
        {
            var t = Vector3d.Zero;
            foreach (var e in m_value)
            {
                var f = e.Force(point);
                if (!f.IsValid) return Vector3d.Unset;
                t += f;
            }
            return t;
        }

        /// <summary>Traces a field line from start: up to count steps of length stepSize along the field's direction;
        /// stops early where the field is zero or singular.</summary>
        public Point3dList SolveSteps(Point3d start, double stepSize, int count, GH_DifferentialSolver solver)
        {
            var points = new Point3dList { start };
            if (!(stepSize > 0)) return points;
            double h = stepSize;
            var p = start;
            for (int i = 0; i < count; i++)
            {
                var k1 = Direction(p);
                Vector3d step;
                switch (solver)
                {
                    case GH_DifferentialSolver.Euler: step = k1; break;
                    case GH_DifferentialSolver.RK2: step = Direction(p + k1 * (h / 2)); break;
                    case GH_DifferentialSolver.RK3:
                        {
                            var k2 = Direction(p + k1 * (h / 2));
                            step = (k1 + 4 * k2 + Direction(p - k1 * h + k2 * (2 * h))) / 6;
                            break;
                        }
                    default:
                        {
                            var k2 = Direction(p + k1 * (h / 2));
                            var k3 = Direction(p + k2 * (h / 2));
                            step = (k1 + 2 * k2 + 2 * k3 + Direction(p + k3 * h)) / 6;
                            break;
                        }
                }
                if (!k1.IsValid || !step.IsValid || step.IsZero) break;
                p += step * h;
                points.Add(p);
            }
            return points;
        }

        Vector3d Direction(Point3d p)
        {
            if (!p.IsValid) return Vector3d.Unset;
            var t = TensorAt(p);
            return t.Unitize() ? t : Vector3d.Unset;
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Field : GH_Param<GH_Field>
    {
        public Param_Field() : base("Field", "Field", "Contains a collection of vector fields", "Params", "Primitive", GH_ParamAccess.item) { }
        public override Guid ComponentGuid => new Guid("3175e3eb-1ae0-4d0b-9395-53480f6a8ec8");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddFieldParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Field(), name, nickname, description, access, new object[0]);
        }
    }
}
