// Stand-in for the host SDK's transform goo: a compound of transform pieces, applied first to last.
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types.Transforms;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Transform : GH_Goo<Transform>
    {
        public GH_Transform() { }
        public GH_Transform(ITransform piece) { CompoundTransforms.Add(piece); }
        public GH_Transform(Transform xform) : this(new Generic(xform)) { }

        public List<ITransform> CompoundTransforms { get; } = new List<ITransform>();

        /// <summary>The product of the pieces (the later piece on the left); identity when there are none.</summary>
        public override Transform Value
        {
            get => CompoundTransforms.Aggregate(Transform.Identity, (m, t) => t.ToMatrix() * m);
            set { CompoundTransforms.Clear(); CompoundTransforms.Add(new Generic(value)); }
        }
        public void ClearCaches() => m_value = Value;

        /// <summary>The inverse of the whole compound as one generic piece; null when the matrix is singular.</summary>
        public GH_Transform GetInverse() => Value.TryGetInverse(out var inv) ? new GH_Transform(inv) : null;

        public override bool IsValid => Value.IsValid;
        public override string TypeName => "Transform";
        public override string TypeDescription => "A transformation matrix";
        public override IGH_Goo Duplicate()
        {
            var t = new GH_Transform();
            t.CompoundTransforms.AddRange(CompoundTransforms.Select(p => p.Duplicate()));
            return t;
        }
        public override string ToString() => CompoundTransforms.Count == 1 ? CompoundTransforms[0].ToString()
            : "Compound (" + string.Join(", ", CompoundTransforms) + ")";

        public override bool CastFrom(object source)
        {
            if (source is GH_Goo<Transform> g && !(source is GH_Transform)) source = g.Value;
            switch (source)
            {
                case GH_Transform t: CompoundTransforms.Clear(); CompoundTransforms.AddRange(t.CompoundTransforms.Select(p => p.Duplicate())); return true;
                case ITransform p: CompoundTransforms.Clear(); CompoundTransforms.Add(p); return true;
                case Transform m: Value = m; return true;
            }
            return false;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Transform)) { target = (Q)(object)Value; return true; }
            return base.CastTo(ref target);
        }
        public override object ScriptVariable() => Value;
    }
}
