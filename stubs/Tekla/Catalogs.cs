// Stand-in for the structural CAD program's API: catalogs (profiles, materials, shapes, components) read from Tekla.Structures.Model.Catalog.txt, plus catalog items.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Tekla.Structures.Geometry3d;

namespace Tekla.Structures.Catalogs
{
    // The data file beside the assembly: "PROFILE name height width" and "MATERIAL name [CONCRETE]" lines.
    internal static class CatalogData
    {
        internal static readonly object Sync = new object();
        internal static readonly Dictionary<string, double[]> Profiles = new Dictionary<string, double[]>(StringComparer.OrdinalIgnoreCase);
        internal static readonly List<string> Materials = new List<string>();
        internal static readonly HashSet<string> Concrete = new HashSet<string>();
        internal static readonly List<ShapeItem> Shapes = new List<ShapeItem>();
        internal static readonly List<ComponentItem> Components = new List<ComponentItem>();

        static CatalogData()
        {
            var file = Path.Combine(Path.GetDirectoryName(typeof(CatalogData).Assembly.Location) ?? "", "Tekla.Structures.Model.Catalog.txt");
            if (!File.Exists(file)) return;
            foreach (var f in File.ReadAllLines(file).Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries)))
            {
                if (f.Length == 4 && f[0] == "PROFILE") Profiles[f[1]] = new[] { double.Parse(f[2], CultureInfo.InvariantCulture), double.Parse(f[3], CultureInfo.InvariantCulture) };
                else if (f.Length >= 2 && f[0] == "MATERIAL") { Materials.Add(f[1]); if (f.Length == 3 && f[2] == "CONCRETE") Concrete.Add(f[1]); }
                else if (f.Length >= 4 && f[0] == "COMPONENT")
                    Components.Add(new ComponentItem { Name = f[1], Number = int.Parse(f[2], CultureInfo.InvariantCulture), Type = (ComponentItem.ComponentTypeEnum)Enum.Parse(typeof(ComponentItem.ComponentTypeEnum), f[3]), UIName = string.Join(" ", f.Skip(4)) });
            }
        }
        internal static double[] ProfileSize(string name) => name != null && Profiles.TryGetValue(name, out var s) ? s : null;
        internal static ShapeItem Shape(string name) { lock (Sync) return Shapes.FirstOrDefault(s => s.Name == name); }
    }

    public partial class CatalogHandler
    {
        /// <summary>
        /// Always true here, whereas Tekla reports whether a running Tekla Structures instance is
        /// connected.
        /// </summary>
        public bool GetConnectionStatus() => true;
        public ShapeItemEnumerator GetShapeItems() { lock (CatalogData.Sync) return new ShapeItemEnumerator(CatalogData.Shapes.ToList()); }
        public ComponentItemEnumerator GetComponentItems() => new ComponentItemEnumerator(CatalogData.Components.ToList());
    }

    public partial class ComponentItemEnumerator
    {
        readonly IList<ComponentItem> _items;
        int _i = -1;
        internal ComponentItemEnumerator(IList<ComponentItem> items) { _items = items; }
        public ComponentItem Current => _items[_i];
        public bool MoveNext() => ++_i < _items.Count;
    }

    public partial class ShapeItemEnumerator
    {
        readonly IList<ShapeItem> _items;
        int _i = -1;
        internal ShapeItemEnumerator(IList<ShapeItem> items) { _items = items; }
        public ShapeItem Current => _items[_i];
        public bool MoveNext() => ++_i < _items.Count;
    }

    public enum ShapeUpAxis { Z_Axis }

    public partial class ShapeItem
    {
        public string Name { get; set; }
        public FacetedBrep ShapeFacetedBrep { get; set; }
        public ShapeUpAxis UpAxis { get; set; }
        public string Fingerprint { get; internal set; }
        public string GeometryHash { get; internal set; }

        // Inserting adds the shape under a new name; the fingerprint is taken from its geometry.
        public bool Insert()
        {
            if (string.IsNullOrEmpty(Name) || ShapeFacetedBrep == null) return false;
            lock (CatalogData.Sync)
            {
                if (CatalogData.Shapes.Any(s => s.Name == Name)) return false;
                Fingerprint = GeometryHash = CatalogInternal.Polymesh.Fingerprint(ShapeFacetedBrep);
                CatalogData.Shapes.Add(this);
            }
            return true;
        }
        /// <summary>
        /// Normals are not used here, whereas Tekla's version stores the normals of a
        /// FacetedBrepWithNormals with the shape.
        /// </summary>
        public bool InsertUsingNormals() => Insert();
        public bool Delete() { lock (CatalogData.Sync) return CatalogData.Shapes.RemoveAll(s => s.Name == Name) > 0; }
    }

    public partial class RebarItem
    {
        public string Size { get; set; }
        public string Grade { get; set; }
        public double BendRadius { get; set; }
    }

    public partial class ComponentItem
    {
        // Three spellings of the same kinds are in use; each set names the same values.
        public enum ComponentTypeEnum
        {
            Catalog = 1, Connection, CustomPart, Detail, Seam,
            COMPONENT = Catalog, CONNECTION = Connection, CUSTOM_PART = CustomPart, DETAIL = Detail, SEAM = Seam,
            ElementComponent = Catalog, ConnectionComponent = Connection, CustomComponent = CustomPart, DetailComponent = Detail, SeamComponent = Seam,
        }
        public string Name { get; set; }
        public int Number { get; set; }
        public ComponentTypeEnum Type { get; set; }
        public string UIName { get; set; }
        public string AttributeFileExtension { get; set; }
    }
}

namespace Tekla.Structures.CatalogInternal
{
    public static partial class Polymesh
    {
        // Hash of the rounded vertex coordinates and face loops.
        public static string Fingerprint(FacetedBrep brep)
        {
            if (brep == null) return null;
            var sb = new StringBuilder();
            foreach (var f in brep.Faces)
                foreach (var loop in new[] { f.Vertices }.Concat(f.Holes.Select(h => h.Vertices)))
                    sb.Append(string.Join(";", loop.Select(v => FormattableString.Invariant($"{v.X:0.###},{v.Y:0.###},{v.Z:0.###}")))).Append('|');
            using (var sha = SHA1.Create())
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(sb.ToString()))).Replace("-", "");
        }
    }

    public static partial class ShapeHandler
    {
        public static bool ExistsByFingerprint(string fingerprint)
        {
            lock (Catalogs.CatalogData.Sync) return Catalogs.CatalogData.Shapes.Any(s => s.Fingerprint == fingerprint);
        }
    }
}
