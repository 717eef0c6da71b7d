// Stand-in for the structural CAD program's API: root namespace (identifiers, component enums, settings) and imported-only namespaces.
using System;

namespace Tekla.Structures
{
    public partial class Identifier
    {
        public int ID { get; set; }
        public Guid GUID { get; set; }
        public Identifier() { }
        public Identifier(int id) { ID = id; }
        public Identifier(Guid guid) { GUID = guid; }
        public bool IsValid() => ID > 0;
        public override bool Equals(object o) => o is Identifier i && i.ID == ID && (ID != 0 || i.GUID == GUID);
        public override int GetHashCode() => ID != 0 ? ID : GUID.GetHashCode();
        public override string ToString() => ID.ToString();
    }

    public enum PositionTypeEnum { }
    public enum AutoDirectionTypeEnum { AUTODIR_FROM_ATTRIBUTE_FILE, AUTODIRECTION_AS_WORKPLANE, AUTODIRECTION_SMART }
    public enum DetailTypeEnum { INTERMEDIATE }

    public static partial class TeklaStructuresSettings
    {
        // The stand-in has no installation, so no advanced option is set.
        public static bool GetAdvancedOption(string name, ref string value) => false;
    }
}

// Namespaces the project only imports.
namespace Tekla.Structures.Datatype { internal static class NamespaceMarker { } }
namespace Tekla.Structures.Filtering { internal static class NamespaceMarker { } }
namespace Tekla.Structures.Filtering.Categories { internal static class NamespaceMarker { } }
namespace Tekla.Structures.Drawing.UI { internal static class NamespaceMarker { } }
