/*
 * Wraps NumberingAttributes for Grasshopper and declares the matching parameter. The parameter's
 * blank items are NumberingAttributesGoo, so incoming data is converted through its CastFrom
 * before it reaches a component.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using System;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class NumberingAttributesGoo : GH_Goo<NumberingAttributes>
    {
        public NumberingAttributesGoo()
        { }

        public NumberingAttributesGoo(NumberingAttributes attr)
        { Value = attr; }

        #region GH_Goo<NumberingAttributes>

        /// <summary>
        /// The copy shares the wrapped NumberingAttributes; NumberingAttributes.Clone makes
        /// separate NumberingSeries objects when independence is needed.
        /// </summary>
        public override IGH_Goo Duplicate()
        { return new NumberingAttributesGoo(Value); }

        /// <summary>
        /// Always true, including when Value is null.
        /// </summary>
        public override bool IsValid
        { get { return true; } }

        /// <summary>
        /// Only a NumberingAttributes object converts here; a NumberingAttributesPrimitive or any
        /// other value goes to the base conversion.
        /// </summary>
        public override bool CastFrom(object source)
        {
            if (source is NumberingAttributes)
            {
                Value = source as NumberingAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla numbering attributes"; } }

        public override string TypeName
        { get { return typeof(NumberingAttributes).ToShortString(); } }
        #endregion
    }

    public class NumberingAttributesParam : Grasshopper.Kernel.GH_Param<GH_Goo<NumberingAttributes>>
    {
        public NumberingAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public NumberingAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<NumberingAttributes> InstantiateT()
        { return new NumberingAttributesGoo(); }

        /// <summary>
        /// Stable identifier Grasshopper uses to recognise this parameter type in saved
        /// definitions.
        /// </summary>
        public override Guid ComponentGuid
        { get { return new Guid("1f124774-6936-4baf-809a-9f9f5f8eb969"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconNumbering; } }
    }
}
