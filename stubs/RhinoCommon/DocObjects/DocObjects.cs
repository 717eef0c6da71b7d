// Stand-in for the geometry library's document objects: attributes and an in-memory object table.
using System;
using System.Collections.Generic;
using System.Drawing;
using Rhino.Geometry;
namespace Rhino.DocObjects
{
    public enum ObjectColorSource { ColorFromLayer = 0, ColorFromObject = 1, ColorFromMaterial = 2, ColorFromParent = 3 }
    public enum ObjectDecoration { None = 0, StartArrowhead = 1, EndArrowhead = 2, BothArrowhead = 3 }

    public partial class ObjectAttributes : IDisposable
    {
        public ObjectColorSource ColorSource { get; set; }
        public Color ObjectColor { get; set; } = Color.Black;
        public ObjectDecoration ObjectDecoration { get; set; }
        public string Name { get; set; }
        public int LayerIndex { get; set; }
        public ObjectAttributes Duplicate() => (ObjectAttributes)MemberwiseClone();
        /// <summary>
        /// Does nothing in this stub; in RhinoCommon, Dispose releases the native attributes the
        /// object wraps.
        /// </summary>
        public void Dispose() { }
    }

    public partial class RhinoObject
    {
        internal RhinoObject(Guid id, GeometryBase geometry, ObjectAttributes attributes) { Id = id; Geometry = geometry; Attributes = attributes ?? new ObjectAttributes(); }
        public Guid Id { get; }
        public GeometryBase Geometry { get; }
        public ObjectAttributes Attributes { get; }
    }
}

namespace Rhino.DocObjects.Tables
{
    // each added object gets a new id; the table keeps a copy of its geometry
    public partial class ObjectTable
    {
        /// <summary>
        /// Objects live only in this list, so adding one raises no document events and records no
        /// undo step as RhinoCommon's document table does; the stub also offers no way to delete or
        /// replace an object.
        /// </summary>
        readonly List<RhinoObject> m_objects = new List<RhinoObject>();
        public int Count => m_objects.Count;
        public RhinoObject Find(Guid id) => m_objects.Find(o => o.Id == id);
        public Guid Add(GeometryBase geometry, ObjectAttributes attributes)
        { if (geometry == null) return Guid.Empty; var o = new RhinoObject(Guid.NewGuid(), geometry.Duplicate(), attributes?.Duplicate()); m_objects.Add(o); return o.Id; }
        public Guid AddPoint(Point3d point) => Add(new Geometry.Point(point), null);
        public Guid AddPoint(Point3d point, ObjectAttributes attributes) => Add(new Geometry.Point(point), attributes);
        public Guid AddLine(Line line) => Add(new LineCurve(line), null);
        public Guid AddLine(Line line, ObjectAttributes attributes) => Add(new LineCurve(line), attributes);
        public Guid AddCurve(Curve curve) => Add(curve, null);
        public Guid AddCurve(Curve curve, ObjectAttributes attributes) => Add(curve, attributes);
        public Guid AddMesh(Mesh mesh) => Add(mesh, null);
        public Guid AddMesh(Mesh mesh, ObjectAttributes attributes) => Add(mesh, attributes);
        public Guid AddBrep(Brep brep) => Add(brep, null);
        public Guid AddBrep(Brep brep, ObjectAttributes attributes) => Add(brep, attributes);
        public Guid AddTextDot(string text, Point3d location) => Add(new TextDot(text, location), null);
        public Guid AddTextDot(string text, Point3d location, ObjectAttributes attributes) => Add(new TextDot(text, location), attributes);
    }
}

// namespaces the parts import without using anything from them
namespace Rhino.DocObjects.Custom { internal static class NamespaceMarker { } }
namespace Rhino.UI.Controls { internal static class NamespaceMarker { } }
namespace Rhino.Runtime { internal static class NamespaceMarker { } }
namespace Rhino.RTree { internal static class NamespaceMarker { } }
namespace Rhino.Commands { public enum Result { Success = 0, Cancel = 1, Nothing = 2, Failure = 3 } }
