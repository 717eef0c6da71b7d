// Stand-in for the host SDK: Voronoi cells as rounded curves.
using System;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.Voronoi
{
    public partial class Cell2
    {
        // the closed outline with every corner rounded by an arc of the radius (smaller where the sides are short)
        public PolyCurve ToPolyCurve(double radius)
        {
            var p = C.Select(n => new Point3d(n.x, n.y, 0)).ToList(); int k = p.Count;
            if (k < 3) return null;
            var tp = new List<(Point3d a, Point3d b, Arc arc)>();
            for (int i = 0; i < k; i++)
            {
                Point3d c = p[i], prev = p[(i + k - 1) % k], next = p[(i + 1) % k];
                Vector3d u = prev - c, w = next - c; double lu = u.Length, lw = w.Length; u.Unitize(); w.Unitize();
                double half = 0.5 * Vector3d.VectorAngle(u, w), d = Math.Min(radius / Math.Tan(half), 0.5 * Math.Min(lu, lw));
                Point3d a = c + u * d, b = c + w * d;
                var bis = u + w; bis.Unitize(); double r = d * Math.Tan(half);
                var mid = c + bis * (r / Math.Sin(half) - r);
                tp.Add((a, b, d > 1e-12 && half < 0.5 * Math.PI - 1e-9 ? new Arc(a, mid, b) : Arc.Unset));
            }
            var pc = new PolyCurve();
            for (int i = 0; i < k; i++)
            {
                if (tp[i].arc.IsValid) pc.Append(new ArcCurve(tp[i].arc));
                var next = tp[(i + 1) % k].a; if (tp[i].b.DistanceTo(next) > 1e-12) pc.Append(new LineCurve(tp[i].b, next));
            }
            return pc;
        }
    }
}
