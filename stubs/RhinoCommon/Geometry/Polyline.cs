// Stand-in for the geometry library: Polyline (a list of vertices).
using System;
using System.Collections.Generic;
using Rhino.Collections;
namespace Rhino.Geometry
{
    public partial class Polyline : Point3dList
    {
        public Polyline() { }
        public Polyline(int initialCapacity) : base(initialCapacity) { }
        public Polyline(IEnumerable<Point3d> collection) : base(collection) { }
        /// <summary>
        /// Needs at least two points, all of them valid, and a total length above zero, so a
        /// zero-length segment between other segments still passes. RhinoCommon's Polyline.IsValid
        /// also rejects any zero-length segment.
        /// </summary>
        public bool IsValid { get { if (Count < 2) return false; foreach (var p in this) if (!p.IsValid) return false; return Length > 0; } }
        public bool IsClosed => Count > 3 && First.DistanceTo(Last) <= RhinoMath.ZeroTolerance;
        public double Length { get { double l = 0; for (int i = 1; i < Count; i++) l += this[i - 1].DistanceTo(this[i]); return l; } }
        public int SegmentCount => Math.Max(0, Count - 1);
        public Line SegmentAt(int index) => index < 0 || index >= SegmentCount ? Line.Unset : new Line(this[index], this[index + 1]);
        public Line[] GetSegments()
        {
            if (Count < 2) return null;
            var s = new Line[Count - 1]; for (int i = 0; i < s.Length; i++) s[i] = SegmentAt(i); return s;
        }
        public Point3d PointAt(double t)
        {
            // parameter i + f lies on segment i at fraction f
            if (Count == 0) return Point3d.Unset;
            if (Count == 1) return this[0];
            int i = (int)Math.Floor(t); if (i < 0) i = 0; if (i > Count - 2) i = Count - 2;
            return SegmentAt(i).PointAt(t - i);
        }
        public double ClosestParameter(Point3d testPoint)
        {
            if (Count < 2) return 0;
            double best = double.MaxValue, bt = 0;
            for (int i = 0; i < Count - 1; i++)
            {
                var s = SegmentAt(i); double t = RhinoMath.Clamp(s.ClosestParameter(testPoint), 0, 1), d = testPoint.DistanceToSquared(s.PointAt(t));
                if (d < best) { best = d; bt = i + t; }
            }
            return bt;
        }
        public Point3d ClosestPoint(Point3d testPoint) => PointAt(ClosestParameter(testPoint));
        public new Polyline Duplicate() => new Polyline(this);
        // merges the ends of each segment shorter than the tolerance into its midpoint
        public int CollapseShortSegments(double tolerance)
        {
            int n = Count;
            for (int i = 0; i < Count - 1;)
            {
                if (Count > 2 && this[i].DistanceTo(this[i + 1]) < tolerance)
                {
                    var m = 0.5 * (this[i] + this[i + 1]);
                    if (i == 0) m = this[0]; else if (i + 1 == Count - 1) m = this[i + 1];
                    this[i] = m; RemoveAt(i + 1);
                }
                else i++;
            }
            return n - Count;
        }
        // removes vertices that end a segment shorter than the tolerance (the last vertex stays)
        public int DeleteShortSegments(double tolerance)
        {
            int n = Count;
            for (int i = 1; i < Count;)
            {
                if (Count > 2 && this[i - 1].DistanceTo(this[i]) <= tolerance) RemoveAt(i == Count - 1 ? i - 1 : i);
                else i++;
            }
            return n - Count;
        }
        // Douglas-Peucker: drops vertices within the tolerance of the simplified path
        public int ReduceSegments(double tolerance)
        {
            if (Count < 3) return 0;
            var keep = new bool[Count]; keep[0] = keep[Count - 1] = true;
            var stack = new Stack<(int, int)>(); stack.Push((0, Count - 1));
            while (stack.Count > 0)
            {
                var (a, b) = stack.Pop(); var seg = new Line(this[a], this[b]);
                double dmax = -1; int im = -1;
                for (int i = a + 1; i < b; i++)
                {
                    double d = this[a] == this[b] ? this[i].DistanceTo(this[a]) : seg.DistanceTo(this[i], true);
                    if (d > dmax) { dmax = d; im = i; }
                }
                if (im >= 0 && dmax > tolerance) { keep[im] = true; stack.Push((a, im)); stack.Push((im, b)); }
            }
            int removed = 0;
            for (int i = Count - 1; i >= 0; i--) if (!keep[i]) { RemoveAt(i); removed++; }
            return removed;
        }
        // moves each vertex towards the average of its neighbours; open ends stay
        public bool Smooth(double amount)
        {
            if (Count < 3) return false;
            bool closed = IsClosed; var p = ToArray(); int n = p.Length;
            for (int i = 0; i < n; i++)
            {
                Point3d prev, next;
                if (i == 0 || i == n - 1) { if (!closed) continue; prev = p[n - 2]; next = p[1]; }
                else { prev = p[i - 1]; next = p[i + 1]; }
                this[i] = p[i] + amount * (0.5 * (prev + next) - p[i]);
            }
            return true;
        }
    }
}
