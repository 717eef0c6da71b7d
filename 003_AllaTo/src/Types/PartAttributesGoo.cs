/*
 * Holds basic Tekla part settings and wraps them for Grasshopper. Plain numbers and text convert
 * into part attributes that set only the class. XmlIgnore keeps Phase and UDAs out of XML
 * serialization.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class PartAttributes
    {
        public string Class;
        public string Finish;
        public string Material;
        public string Name;
        public string Profile;

        [System.Xml.Serialization.XmlIgnore]
        public int? Phase;
        [System.Xml.Serialization.XmlIgnore]
        public Attributes UDAs;
    }

    public class PartAttributesGoo : GH_Goo<PartAttributes>
    {
        public PartAttributesGoo()
        { }

        public PartAttributesGoo(PartAttributes attr)
        { Value = attr; }

        #region GH_Goo<PartAttributes>

        /// <summary>
        /// Shares the same PartAttributes reference with the original wrapper.
        /// </summary>
        public override IGH_Goo Duplicate()
        { return new PartAttributesGoo(Value); }

        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is PartAttributes)
            {
                Value = source as PartAttributes;
                return true;
            }

            // Number, integer and string Goo are unwrapped first, then ints and doubles become
            // text, so all of them reach the same string branch. A double is truncated toward
            // zero, so 3.9 becomes "3" and -2.5 becomes "-2".
            if (source is Grasshopper.Kernel.Types.GH_Number)
                source = (source as Grasshopper.Kernel.Types.GH_Number).Value;
            if (source is Grasshopper.Kernel.Types.GH_Integer)
                source = (source as Grasshopper.Kernel.Types.GH_Integer).Value;
            if (source is Grasshopper.Kernel.Types.GH_String)
                source = (source as Grasshopper.Kernel.Types.GH_String).Value;

            if (source is int)
                source = source.ToString();

            if (source is double)
                source = ((int)((double)source)).ToString();

            // Any string, empty or not, becomes a PartAttributes with only Class set and every
            // other field null.
            if (source is string)
            {
                // default to class number
                string partClass = source as string;
                Value = new PartAttributes() { Class = partClass };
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
        { get { return "Tekla part attributes"; } }

        public override string TypeName
        { get { return typeof(PartAttributes).ToShortString(); } }
        #endregion
    }
}
