/*
 * Wraps DeformingAttributes for Grasshopper and declares the matching parameter. The parameter's
 * blank items are DeformingAttributesGoo, so incoming data is converted through its CastFrom. That
 * CastFrom accepts only DeformingAttributes objects and passes other sources to the base
 * conversion.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using System;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class DeformingAttributesGoo : GH_Goo<DeformingAttributes>
    {
        public DeformingAttributesGoo()
        { }

        public DeformingAttributesGoo(DeformingAttributes attr)
        { Value = attr; }

        #region GH_Goo<DeformingAttributes>

        /// <summary>
        /// The copy holds the same DeformingAttributes reference; DeformingAttributes.Clone gives
        /// an independent copy when one is needed.
        /// </summary>
        public override IGH_Goo Duplicate()
        { return new DeformingAttributesGoo(Value); }

        /// <summary>
        /// Always true, including when Value is null.
        /// </summary>
        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is DeformingAttributes)
            {
                Value = source as DeformingAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        /// <summary>
        /// Shows only the short type name, not the deformation values.
        /// </summary>
        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla deforming attributes"; } }

        public override string TypeName
        { get { return typeof(DeformingAttributes).ToShortString(); } }
        #endregion
    }

    public class DeformingAttributesParam : Grasshopper.Kernel.GH_Param<GH_Goo<DeformingAttributes>>
    {
        public DeformingAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public DeformingAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<DeformingAttributes> InstantiateT()
        { return new DeformingAttributesGoo(); }

        /// <summary>
        /// Stable identifier Grasshopper uses to recognise this parameter type in saved
        /// definitions.
        /// </summary>
        public override Guid ComponentGuid
        { get { return new Guid("c122bf15-929b-44ce-a42b-ee4349fb3cb4"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconDeforming; } }
    }
}
