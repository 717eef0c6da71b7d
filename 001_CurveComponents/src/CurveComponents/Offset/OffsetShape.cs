/*
 * Turns a polyline into per-vertex miter data and builds the raw offset outline from it. The
 * constructor cleans the polyline and records a direction for each point. CreateOffsetChain moves
 * every vertex along that direction by the scaled distance and links consecutive moved points into
 * edges.
 */
using System;
using System.Collections.Generic;
using Rhino.Geometry;

namespace CurveComponents.Offset
{
    public class OffsetShape
    {
        private readonly List<OffsetVertex> _vertices = new List<OffsetVertex>();

        public OffsetShape(Polyline polyline, out List<string> messages)
        {
            FixPolyline(polyline, out messages);

            var end = polyline.Count - 1;
            for (var i = 0; i <= end; i++)
            {
                // The closed polyline repeats its first point at the end, so the first vertex's
                // predecessor is at end - 1 and the last vertex's successor is at index 1.
                Point3d pre;
                if (i == 0)
                    pre = polyline[end - 1];
                else
                    pre = polyline[i - 1];

                var cur = polyline[i];

                Point3d next;
                if (i == end)
                    next = polyline[1];
                else
                    next = polyline[i + 1];

                var prevec = cur - pre;
                prevec.Unitize();

                var nextvec = next - cur;
                nextvec.Unitize();

                // Summing the unit tangents gives the corner bisector. Rotating it 90° about Z
                // points it left of travel, which is inward for a counterclockwise outline.
                var dir = prevec + nextvec;
                dir.Unitize();
                dir.Rotate(Math.PI / 2, Vector3d.ZAxis);

                _vertices.Add(new OffsetVertex(cur, dir, nextvec));
            }
        }

        public EdgeChain CreateOffsetChain(double distance)
        {
            var segments = new EdgeChain();
            for (var i = 0; i < _vertices.Count - 1; i++)
            {
                var v0 = _vertices[i];
                var v1 = _vertices[i + 1];

                // Factor stretches the move so the offset edge stays at the given distance from
                // the original edge; at a right-angle corner with distance 1, the vertex moves
                // about 1.414.
                var p0 = v0.Point + v0.Factor * distance * v0.Direction;
                var p1 = v1.Point + v1.Factor * distance * v1.Direction;

                var t0 = new Node(p0, NodeType.Offset);
                var t1 = new Node(p1, NodeType.Offset);

                var d0 = v1.Point - v0.Point;
                var d1 = p1 - p0;

                // With a π/2 tolerance, IsParallelTo returns -1 when the offset edge points more
                // than 90° away from its source edge, so a flipped edge is marked AntiParallel.
                var isAntiParallel = d0.IsParallelTo(d1, Math.PI / 2);
                var validity = EdgeValidity.Unset;
                if (isAntiParallel == -1)
                    validity = EdgeValidity.AntiParallel;

                segments.AddEdge(new Edge(t0, t1, validity));
            }
            return segments;
        }

        private static void FixPolyline(Polyline polyline, out List<string> messages)
        {
            if (polyline == null) throw new ArgumentNullException(nameof(polyline));
            if (polyline.Count < 3) throw new ArgumentException("多重直线所含顶点过少");

            // Initiate an empty list to store fixing messages
            messages = new List<string>();

            // Drop Z-Coordinates
            for (var i = 0; i < polyline.Count; i++)
                polyline.Z[i] = 0;

            // Remove short segments
            for (var i = polyline.Count - 1; i > 0; i--)
            {
                // Scanning from the end lets RemoveAt drop a point within 1e-12 of its predecessor
                // without shifting the points still to check.
                var prev = polyline[i];
                var next = polyline[i - 1];

                var dis = prev.DistanceTo(next);
                if (dis < 1e-12)
                {
                    polyline.RemoveAt(i);
                    messages.Add("短分段已被移除。");
                }
            }

            // Close Polyline
            if (!polyline.IsClosed)
                polyline.Add(polyline[0]);

            // Check vertex count
            if (polyline.Count < 4)
                throw new ArgumentException("多重直线必须至少是三角形");
        }
    }
}
