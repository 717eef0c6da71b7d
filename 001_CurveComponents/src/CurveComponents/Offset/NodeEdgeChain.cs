/*
 * Graph pieces for turning a raw offset outline into loops. A Node holds a point and a NodeType,
 * an Edge joins two nodes and carries an EdgeValidity, and an EdgeChain keeps edges in order.
 * After AddEdge fills a chain, ShatterSegments splits edges where they cross and ComputeValidity
 * grades the still-unset edges against the base outline. FindLoops then walks the pieces into
 * sub-chains, switching branches at crossing nodes.
 */
using System;
using System.Collections.Generic;
using Rhino;
using Rhino.Geometry;
using Rhino.Collections;
using Rhino.Geometry.Intersect;
using Rhino.DocObjects;
using Rhino.Display;
using System.Drawing;

namespace CurveComponents.Offset
{
    public class Node
    {
        public Node(Point3d point, NodeType type)
        {
            Point = point;
            Type = type;
        }

        public Point3d Point { get; set; }
        public NodeType Type { get; set; }

        /// <summary>
        /// CoincidenceTolerance is the distance below which FindNextEdge treats two crossing nodes
        /// as the same point.
        /// </summary>
        public const double CoincidenceTolerance = 1e-8;
        public const double ZeroLengthTolerance = 1e-6;
    }

    public class Edge
    {
        public Edge(Node node0, Node node1, EdgeValidity validity)
        {
            Node0 = node0;
            Node1 = node1;
            Validity = validity;
        }

        public Node Node0 { get; set; }
        public Node Node1 { get; set; }
        public EdgeValidity Validity { get; set; }

        public bool IsValid => Validity == EdgeValidity.Valid;
        public Line Line => new Line(Node0.Point, Node1.Point);

        /// <summary>
        /// Splits the edge at normalized line parameters (0 at Node0, 1 at Node1) and returns the
        /// pieces in order. If no usable parameter remains, the list holds just this edge.
        /// </summary>
        public List<Edge> Shatter(IEnumerable<double> parameters)
        {
            var shatteredEdges = new List<Edge>();
            shatteredEdges.Add(this);

            if (parameters == null) return shatteredEdges;

            var allParameters = new List<double>(parameters);
            // Parameters outside [0, 1] lie beyond the segment and are discarded.
            for (var i = allParameters.Count - 1; i >= 0; i--)
            {
                if (allParameters[i] < 0 || allParameters[i] > 1)
                    allParameters.RemoveAt(i);
            }
            if (allParameters.Count == 0) return shatteredEdges;

            // Adding both ends, sorting and dropping exact duplicates gives the piece boundaries,
            // so {0.5, 0.25, 0.5} becomes [0, 0.25, 0.5, 1], which is three pieces.
            allParameters.Add(0);
            allParameters.Add(1);
            allParameters.Sort();
            for (var i = allParameters.Count - 1; i > 0; i--)
            {
                if (allParameters[i] == allParameters[i - 1])
                    allParameters.RemoveAt(i);
            }
            // If only the two ends are left, every parameter was 0 or 1 and nothing splits.
            if (allParameters.Count <= 2) return shatteredEdges;

            shatteredEdges.Clear();
            var line = Line;
            for (var i = 0; i < allParameters.Count - 1; i++)
            {
                var u0 = allParameters[i + 0];
                var u1 = allParameters[i + 1];

                var p0 = line.PointAt(u0);
                var p1 = line.PointAt(u1);
                if (p0 == p1)
                    continue;

                var t0NodeType = Node0.Type;
                var t1NodeType = Node1.Type;

                // An end at an interior parameter is a crossing, so it becomes Cross, while ends
                // at 0 and 1 keep the type of the original node.
                if (u0 != 0 && u0 != 1)
                    t0NodeType = NodeType.Cross;

                if (u1 != 0 && u1 != 1)
                    t1NodeType = NodeType.Cross;

                var t0 = new Node(p0, t0NodeType);
                var t1 = new Node(p1, t1NodeType);

                // From the second piece on, the start reuses the previous piece's end node, so
                // consecutive pieces share one Node object.
                if (shatteredEdges.Count > 0)
                    t0 = shatteredEdges[shatteredEdges.Count - 1].Node1;

                shatteredEdges.Add(new Edge(t0, t1, Validity));
            }

            return shatteredEdges;
        }

        public double DistanceTo(Polyline polyline)
        {
            var line = Line;

            var distance = double.MaxValue;
            foreach (var target in polyline.GetSegments())
            {
                var dis = Distance(line, target);
                if (dis <= 0) return 0;
                distance = Math.Min(distance, dis);
            }

            return distance;
        }

        /// <summary>
        /// Gives zero when LineLine, run on the finite segments with zero tolerance, finds a
        /// crossing with both parameters in [0, 1]. Otherwise it takes the least of the four
        /// endpoint-to-segment distances, which is where the closest points lie for coplanar
        /// segments that don't cross.
        /// </summary>
        private double Distance(Line A, Line B)
        {
            double pA, pB;
            if (Intersection.LineLine(A, B, out pA, out pB, 0, true))
                if (pA >= 0 && pA <= 1 && pB >= 0 && pB <= 1)
                    return 0;

            var distance = double.MaxValue;

            distance = Math.Min(distance, A.DistanceTo(B.From, true));
            distance = Math.Min(distance, A.DistanceTo(B.To, true));

            distance = Math.Min(distance, B.DistanceTo(A.From, true));
            distance = Math.Min(distance, B.DistanceTo(A.To, true));

            return distance;
        }
    }

    /// <summary>
    /// An ordered list of edges forming an offset outline or a loop cut from it. The start and end
    /// properties read the first and last edge, so they need a non-empty chain.
    /// </summary>
    public class EdgeChain
    {
        private readonly List<Edge> _edges = new List<Edge>();

        public int Count => _edges.Count;

        public Point3d PointAtStart => _edges[0].Node0.Point;
        public Point3d PointAtEnd => _edges[Count - 1].Node1.Point;

        public NodeType TypeAtStart => _edges[0].Node0.Type;
        public NodeType TypeAtEnd => _edges[Count - 1].Node1.Type;

        /// <summary>
        /// The chain is closed when its last end lies within 1e-8 of its first start; a single edge
        /// never counts as closed.
        /// </summary>
        public bool IsClosed
        {
            get
            {
                if (Count < 2) return false;
                return PointAtStart.DistanceTo(PointAtEnd) < (double) 1E-08;
            }
        }

        public bool ContainsInvalidEdges
        {
            get
            {
                foreach (var edge in _edges)
                    if (edge.Validity != EdgeValidity.Valid)
                        return true;

                return false;
            }
        }

        public void AddEdge(Edge segment)
        {
            _edges.Add(segment);
        }

        /// <summary>
        /// Replaces each edge by its pieces at every crossing with another edge, keeping chain
        /// order. All pairs are tested.
        /// </summary>
        public void ShatterSegments()
        {
            if (_edges.Count < 2) return;

            var parameters = new List<List<double>>();
            for (var i = 0; i < _edges.Count; i++)
                parameters.Add(new List<double>());

            for (var i = 0; i < _edges.Count - 1; i++)
            {
                var L0 = _edges[i].Line;
                for (var j = i + 1; j < _edges.Count; j++)
                {
                    var L1 = _edges[j].Line;

                    double u0, u1;
                    if (Intersection.LineLine(L0, L1, out u0, out u1, 0, true))
                    {
                        // Only crossings strictly inside both segments count, so adjacent edges
                        // meeting at a shared end do not split each other.
                        if (u0 > 0 && u0 < 1 && u1 > 0 && u1 < 1)
                        {
                            parameters[i].Add(u0);
                            parameters[j].Add(u1);
                        }
                    }
                }
            }

            // Each edge is cut once with all the parameters gathered for it, so an edge crossed
            // twice becomes three pieces.
            var shatteredEdges = new List<Edge>();
            for (var i = 0; i < _edges.Count; i++)
                shatteredEdges.AddRange(_edges[i].Shatter(parameters[i]));

            // fix shattered chain by replace old chain with new chain
            _edges.Clear();
            _edges.AddRange(shatteredEdges);
        }

        /// <summary>
        /// Grades each Unset edge by its distance to the base outline: below 1e-8 it is
        /// Intersecting, below offsetDistance - 1e-6 it is TooClose, and otherwise it is Valid.
        /// With offsetDistance 1, an edge 0.5 away is TooClose. Already graded edges, such as
        /// AntiParallel ones, keep their value.
        /// </summary>
        public void ComputeValidity(Polyline baseShape, double offsetDistance)
        {
            for (var i = 0; i < _edges.Count; i++)
            {
                var edge = _edges[i];
                if (edge.Validity != EdgeValidity.Unset) continue;

                var validity = EdgeValidity.Valid;
                var distance = edge.DistanceTo(baseShape);

                if (distance < (double) 1E-08)
                    validity = EdgeValidity.Intersecting;
                else if (distance < offsetDistance - (double) 1E-06)
                    validity = EdgeValidity.TooClose;

                _edges[i].Validity = validity;
            }
        }

        public void RemoveInvalidEdges()
        {

        }

        private void RemoveEdge(int index)
        {
            var removalMap = new List<bool>();
            foreach (var so in _edges)
                removalMap.Add(false);
            removalMap[index] = true;

            var start = index;
            while (true)
            {
                if (_edges[start].Node0.Type == NodeType.Cross)
                    break;
                start--;
                if (start < 0) start = _edges.Count - 1;
                if (removalMap[start])
                    break;
                removalMap[start] = true;
            }
            var end = index;
            while (true)
            {
                if (_edges[end].Node1.Type == NodeType.Cross)
                    break;
                end++;
                if (end >= _edges.Count) end = 0;
                if (removalMap[end])
                    break;
                removalMap[end] = true;
            }
            for (var i = _edges.Count - 1; i >= 0; i--)
                if (removalMap[i])
                    _edges.RemoveAt(i);
        }

        /// <summary>
        /// Draws into RhinoDoc.ActiveDoc. Each edge gets its index at the midpoint, a green line if
        /// valid or a red line plus its validity name, and a start marker: x for Cross, v
        /// otherwise.
        /// </summary>
        public void AddToRhino()
        {
            var doc = RhinoDoc.ActiveDoc;
            var idx = -1;
            foreach (var edge in _edges)
            {
                idx++;
                var line = edge.Line;

                AddDot(doc, idx.ToString(), line.PointAt(0.5), Color.White);
                if (edge.IsValid)
                {
                    AddLine(doc, line, Color.SeaGreen);
                }
                else
                {
                    AddLine(doc, line, Color.Crimson);
                    AddDot(doc, edge.Validity.ToString(), line.PointAt(0.35), Color.DarkRed);
                }

                if (edge.Node0.Type == NodeType.Cross)
                    AddDot(doc, "x", line.PointAt(0), Color.Indigo);

                else
                    AddDot(doc, "v", line.PointAt(0), Color.MediumOrchid);

            }
        }

        private void AddLine(RhinoDoc doc, Line line, Color color)
        {
            var att = doc.CreateDefaultAttributes();
            att.ColorSource = ObjectColorSource.ColorFromObject;
            att.ObjectColor = color;
            doc.Objects.AddLine(line, att);
            att.Dispose();
        }

        // TextDot三元组，text内容为第一个输入，point坐标为第二个输入，color颜色为第三个输入
        private void AddDot(RhinoDoc doc, string text, Point3d point, Color color)
        {
            var att = doc.CreateDefaultAttributes();
            att.ColorSource = ObjectColorSource.ColorFromObject;
            att.ObjectColor = color;
            var dot = new TextDot(text, point);
            doc.Objects.AddTextDot(dot, att);
            dot.Dispose();
            att.Dispose();
        }

        /// <summary>
        /// Starts with the first edge's start point and then adds each edge's end, assuming edges
        /// join end to start; at least one edge is required.
        /// </summary>
        public Polyline ToPolyline()
        {
            var polyline = new Polyline();
            polyline.Add(_edges[0].Node0.Point);
            foreach (var edge in _edges)
                polyline.Add(edge.Node1.Point);
            return polyline;
        }

        /// <summary>
        /// Starts a sub-chain at each unassigned edge and follows FindNextEdge until the chain
        /// closes, no next edge exists, or the next edge is already used. Sub-chains may stay open.
        /// </summary>
        public List<EdgeChain> FindLoops()
        {
            var loops = new List<EdgeChain>();

            // Create a table containing sub-chain idices
            var subchains = new List<int>(Count);
            for (var i = 0; i < Count; i++)
                subchains.Add(-1);

            // Iterate
            var current = 0;
            while (true)
            {
                // current counts assigned edges, so the loop ends once every edge belongs to a
                // sub-chain.
                if (current == Count) break;

                var found = false;
                for (var i = 0; i < Count; i++)
                {
                    if (subchains[i] != -1) continue;

                    found = true;

                    var chainIndex = loops.Count;
                    var chain = new EdgeChain();
                    loops.Add(chain);

                    var index = i;
                    do
                    {
                        var edge = _edges[index];
                        chain.AddEdge(edge);

                        subchains[index] = chainIndex;
                        current++;

                        if (chain.IsClosed)
                            break;

                        index = FindNextEdge(index, subchains);
                    } while (index >= 0 && subchains[index] == -1);

                }
                if (!found) break;
            }

            return loops;
        }

        /// <summary>
        /// After an Offset end, the walk takes the next edge in chain order, wrapping to 0. After a
        /// Cross end, the search starts two edges ahead and skips the piece that continues straight
        /// from the shared node. It turns onto the first unassigned edge that starts at a Cross
        /// node within CoincidenceTolerance of this end. Otherwise it returns -1.
        /// </summary>
        private int FindNextEdge(int index, List<int> map)
        {
            var edge = _edges[index];

            var i = index;

            if (edge.Node1.Type == NodeType.Offset)
            {
                i++;
                if (i >= Count)
                    i = 0;
                RhinoApp.WriteLine("连接边{0}至{1}.", index, i);
                return i;
            }

            if (edge.Node1.Type == NodeType.Cross)
            {
                for (var j = i + 2; j < int.MaxValue; j++)
                {
                    var k = j;
                    // j grows past Count, so it is reduced modulo Count; reaching index again
                    // means the whole chain was searched.
                    while (k >= Count)
                        k -= Count;

                    if (k == index) break;

                    if (map[k] == -1 && _edges[k].Node0.Type == NodeType.Cross)
                    {
                        var distance = edge.Node1.Point.DistanceTo(_edges[k].Node0.Point);
                        if (distance <= Node.CoincidenceTolerance)
                        {
                            RhinoApp.WriteLine("连接边{0}至{1}.", index, k);
                            return k;
                        }
                    }
                }
            }

            return -1;
        }

        /// <summary>
        /// Takes edges in chain order and adds each to the chain on top of a stack. A chain whose
        /// ends meet within 1e-12 moves to the result. A chain ending at a Cross node stays beneath
        /// a new chain for the branch. Chains left on the stack are appended top first.
        /// </summary>
        public List<EdgeChain> FindLoops2()
        {
            var loops = new List<EdgeChain>();
            var stack = new Stack<EdgeChain>();

            for (var i = 0; i < _edges.Count; i++)
            {
                if (stack.Count == 0) stack.Push(new EdgeChain());

                var edge = _edges[i];
                var segments = stack.Peek();
                segments.AddEdge(edge);

                var PtS = segments.PointAtStart;
                var PtE = segments.PointAtEnd;
                if (PtS.DistanceTo(PtE) < 1e-12)
                {
                    loops.Add(segments);
                    stack.Pop();
                }
                else if (segments.TypeAtEnd == NodeType.Cross)
                {
                    stack.Push(new EdgeChain());
                }
            }

            loops.AddRange(stack);

            return loops;
        }
    }
}
