// Stand-in for the structural CAD program's API: solids of parts (box of a beam, prism of a plate, placed catalog shape) and their face/loop/vertex enumerators.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Solid;

namespace Tekla.Structures.Model
{
    // Faces as loops of points: the first loop of a face is its outer boundary, the rest are holes.
    public partial class Solid
    {
        public enum SolidCreationTypeEnum { NORMAL }
        readonly List<List<List<Point>>> _faces;
        internal Solid(List<List<List<Point>>> faces) { _faces = faces ?? new List<List<List<Point>>>(); }
        public FaceEnumerator GetFaceEnumerator() => new FaceEnumerator(_faces.Select(f => new Face(f)).ToList());

        // Section by the plane through three points: the outer-loop edges crossing the plane give the
        // points of one loop, ordered around their centre (exact for the convex solids made here).
        public IEnumerator IntersectAllFaces(Point p1, Point p2, Point p3)
        {
            var n = new Vector(p2 - p1).Cross(new Vector(p3 - p1));
            var pts = new List<Point>();
            foreach (var loop in _faces.Select(f => f[0]))
                for (int i = 0; i < loop.Count; i++)
                {
                    Point a = loop[i], b = loop[(i + 1) % loop.Count];
                    double da = n.Dot(new Vector(a - p1)), db = n.Dot(new Vector(b - p1));
                    if (da * db > 0 || da == db) continue;
                    double t = da / (da - db);
                    var x = new Point(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Z + (b.Z - a.Z) * t);
                    if (!pts.Contains(x)) pts.Add(x);
                }
            var result = new ArrayList();
            if (pts.Count >= 3)
            {
                var c = new Point(pts.Average(p => p.X), pts.Average(p => p.Y), pts.Average(p => p.Z));
                var u = new Vector(p2 - p1); u.Normalize();
                var v = n.Cross(u); v.Normalize();
                var loop = pts.OrderBy(p => Math.Atan2(v.Dot(new Vector(p - c)), u.Dot(new Vector(p - c)))).ToList();
                result.Add(new ArrayList { new ArrayList(loop) });
            }
            return result.GetEnumerator();
        }

        // Local axes of a member: x along it, y towards global Z (global X for vertical members).
        internal static CoordinateSystem Axes(Point start, Point end)
        {
            var x = new Vector(end - start);
            if (x.Normalize() == 0) return new CoordinateSystem(new Point(start), new Vector(1, 0, 0), new Vector(0, 1, 0));
            var up = Math.Abs(x.Z) > 0.999999 ? new Vector(1, 0, 0) : new Vector(0, 0, 1);
            var y = new Vector(up - x * x.Dot(up)); y.Normalize();
            return new CoordinateSystem(new Point(start), x, y);
        }

        static double[] Numbers(string profile) =>
            Regex.Matches(profile ?? "", @"\d+(\.\d+)?").Cast<Match>().Select(m => double.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture)).ToArray();

        // Box of height x width from the profile catalog, or from the numbers in the profile text ("200*300").
        internal static List<List<List<Point>>> Box(Point start, Point end, string profile)
        {
            var faces = new List<List<List<Point>>>();
            double[] hb = Catalogs.CatalogData.ProfileSize(profile) ?? Numbers(profile);
            var cs = Axes(start, end);
            if (hb.Length == 0 || new Vector(end - start).GetLength() == 0) return faces;
            double h = hb[0], b = hb.Length > 1 ? hb[1] : hb[0];
            var y = cs.AxisY * (h / 2);
            var z = cs.AxisX.Cross(cs.AxisY) * (b / 2);
            Point[] s = { start - y - z, start + y - z, start + y + z, start - y + z };
            Point[] e = s.Select(p => p + (end - start)).ToArray();
            faces.Add(One(Enumerable.Reverse(s))); faces.Add(One(e));
            for (int i = 0; i < 4; i++) faces.Add(One(new[] { s[i], s[(i + 1) % 4], e[(i + 1) % 4], e[i] }));
            return faces;
        }

        // Contour extruded by the plate thickness (first number of the profile), centred on the contour.
        internal static List<List<List<Point>>> Prism(List<Point> contour, string profile)
        {
            var faces = new List<List<List<Point>>>();
            var pts = contour.Select(p => new Point(p)).ToList();
            if (pts.Count > 1 && pts[0] == pts[pts.Count - 1]) pts.RemoveAt(pts.Count - 1);
            var t = Numbers(profile);
            if (pts.Count < 3 || t.Length == 0) return faces;
            var n = new Vector();
            for (int i = 0; i < pts.Count; i++)
            {
                Point a = pts[i], b = pts[(i + 1) % pts.Count];
                n.X += (a.Y - b.Y) * (a.Z + b.Z); n.Y += (a.Z - b.Z) * (a.X + b.X); n.Z += (a.X - b.X) * (a.Y + b.Y);
            }
            if (n.Normalize(t[0] / 2) == 0) return faces;
            var bottom = pts.Select(p => p - n).ToList();
            var top = pts.Select(p => p + n).ToList();
            faces.Add(One(Enumerable.Reverse(bottom))); faces.Add(One(top));
            for (int i = 0; i < pts.Count; i++)
                faces.Add(One(new[] { bottom[i], bottom[(i + 1) % pts.Count], top[(i + 1) % pts.Count], top[i] }));
            return faces;
        }

        // The catalog shape of that name, placed in the member's local axes.
        internal static List<List<List<Point>>> Shape(CoordinateSystem cs, string name)
        {
            var brep = Catalogs.CatalogData.Shape(name)?.ShapeFacetedBrep;
            if (brep == null) return new List<List<List<Point>>>();
            var m = MatrixFactory.ToGlobal(cs);
            return brep.Faces.Select(f => new[] { f.Vertices }.Concat(f.Holes.Select(h => h.Vertices))
                .Select(l => l.Select(p => m.Transform(p)).ToList()).ToList()).ToList();
        }

        static List<List<Point>> One(IEnumerable<Point> loop) => new List<List<Point>> { loop.ToList() };
    }
}

namespace Tekla.Structures.Solid
{
    public partial class FaceEnumerator : Enumerator<Face> { internal FaceEnumerator(IList<Face> items) : base(items) { } }
    public partial class LoopEnumerator : Enumerator<Loop> { internal LoopEnumerator(IList<Loop> items) : base(items) { } }
    public partial class VertexEnumerator : Enumerator<Point> { internal VertexEnumerator(IList<Point> items) : base(items) { } }

    public abstract partial class Enumerator<T> : IEnumerator
    {
        readonly IList<T> _items;
        int _i = -1;
        internal Enumerator(IList<T> items) { _items = items; }
        public T Current => _items[_i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++_i < _items.Count;
        public void Reset() => _i = -1;
    }

    public partial class Face
    {
        readonly List<List<Point>> _loops;
        internal Face(List<List<Point>> loops) { _loops = loops; }
        public LoopEnumerator GetLoopEnumerator() => new LoopEnumerator(_loops.Select(l => new Loop(l)).ToList());
    }

    public partial class Loop
    {
        readonly List<Point> _vertices;
        internal Loop(List<Point> vertices) { _vertices = vertices; }
        public VertexEnumerator GetVertexEnumerator() => new VertexEnumerator(_vertices);
    }
}
