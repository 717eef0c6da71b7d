/*
 * Holds assembly settings in two forms. AssemblyAttributes uses a Tekla numbering series and an
 * Attributes object; its UDAs field is excluded from XML serialization.
 * AssemblyAttributesPrimitive stores only strings and an int, and GetAttributes rebuilds the
 * richer form from it, parsing the UDAs text through Attributes.Parse.
 */
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class AssemblyAttributes
    {
        public string Name;
        public NumberingSeries AssemblyNumber;
        [System.Xml.Serialization.XmlIgnore]
        public Attributes UDAs;

        /// <summary>
        /// Make a deep copy of this 
        /// </summary>
        public AssemblyAttributes Clone()
        {
            // Builds new NumberingSeries and Attributes objects rather than sharing references.
            // AssemblyNumber must be non-null, or reading its Prefix throws.
            return new AssemblyAttributes { Name = Name, AssemblyNumber = new NumberingSeries(AssemblyNumber.Prefix, AssemblyNumber.StartNumber), UDAs = new Attributes(UDAs) };
        }
    }

    public class AssemblyAttributesPrimitive
    {
        public string Name;
        public string AssemblyNumberPrefix;
        public int AssemblyNumberStartNumber;
        public string UDAs;

        /// <summary>
        /// Make a convert from the AssemblyAttributesPrimitive to the AssemblyAttributes class 
        /// </summary>
        public AssemblyAttributes GetAttributes()
        {
            // The prefix and start number become a fresh NumberingSeries. For example, "A" and 1
            // give a series with Prefix "A" and StartNumber 1.
            return new AssemblyAttributes { Name = Name, AssemblyNumber = new NumberingSeries(AssemblyNumberPrefix, AssemblyNumberStartNumber), UDAs = Attributes.Parse(UDAs, false) };
        }
    }
}
