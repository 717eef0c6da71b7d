using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Grasshopper.Kernel;

using Rhino;
using Rhino.Geometry;

namespace FilletEdgeComponents
{
    /// <summary>
    /// EdgesByClosedNess生成器。
    /// </summary>
    public sealed class EdgesByClosednessComponent : GH_Component
    {
        /// <summary>
        /// EdgesByClosedness组件。
        /// </summary>
        public EdgesByClosednessComponent()
          : base("封闭边", "EdgesCls", "选择封闭边", "曲面", "Util") { }

        /// <summary>
        /// 注册输入参数。
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
          pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
          pManager.AddBooleanParameter("相切", "T", "若true，则将考虑连续相切边。", GH_ParamAccess.item, false);
        }

        /// <summary>
        /// 注册输出参数。
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
          pManager.AddCurveParameter("封闭", "C", "封闭边曲线", GH_ParamAccess.list);
          pManager.AddIntegerParameter("封闭索引", "Ci", "封闭边索引。", GH_ParamAccess.list);
          pManager.AddCurveParameter("开放", "O", "开放边曲线", GH_ParamAccess.list);
          pManager.AddIntegerParameter("开放索引", "Oi", "开放边索引", GH_ParamAccess.list);
        }

        /// <summary>
        /// 获取图标。
        /// </summary>
        protected override Bitmap Icon
        {
          get
          {return CurveComponents.Properties.Resources.EdgesByClosedness_24x24;}
        }

        /// <summary>
        /// 组件GUID。
        /// </summary>
        public override Guid ComponentGuid
        {
          get { return new Guid("{70905BE1-E22F-4FA8-B9AE-E119D417904F}"); }
        }

        /// <summary>
        /// 暴露级别。
        /// </summary>
        public override GH_Exposure Exposure
        {
          get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// 核心解方法。
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess access)
        {
          var brep   = default(Brep);
          var chain  = false;

          if(!access.GetData(0, ref brep)) { return; }
          if(brep == null) { return; }
          if(!access.GetData(1, ref chain)) { return; }

          var tol    = DocumentTolerance();
          var atol   = DocumentAngleTolerance();

          // 简单链接（不是连锁）
          if(!chain)
          {
            var closed = new List<BrepEdge>();
            var open   = new List<BrepEdge>();

            foreach(var edge in brep.Edges)
            {
              var l = new Link(edge);

              // Comparing a link with itself asks whether the edge's end meets its own start in
              // position and tangent, that is, whether it closes alone.
              if(l.Continues(l, tol, atol))
              {
                closed.Add(edge);
              }
              else
              {
                open.Add(edge);
              }
            }

            access.SetDataList(0, closed.ConvertAll(edge => edge.DuplicateCurve()));
            access.SetDataList(1, closed.ConvertAll(edge => edge.EdgeIndex));
            access.SetDataList(2, open.ConvertAll(edge => edge.DuplicateCurve()));
            access.SetDataList(3, open.ConvertAll(edge => edge.EdgeIndex));

            return;
          }

          // Self-closed edges are settled here; only the rest go into the pool to be chained.
          var poolCont = new List<Link>(brep.Edges.Count);
          var closedSegs = new List<Link>();
          var openSegs   = new List<Link>();

          for(var i = 0; i < brep.Edges.Count; i++)
          {
            var edge = new Link(brep.Edges[i]);

            if(edge.Continues(edge, tol, atol))
            {
              closedSegs.Add(edge);
            }
            else
            {
              // A fresh Link keeps the pooled entry independent of the Reversed state left by the
              // self test.
              poolCont.Add(new Link(brep.Edges[i]));
            }
          }

          var pool = new Links(poolCont);
          while(pool.Count > 0)
          {
            // A lone leftover edge has no partner to chain with, so it is reported open.
            if(pool.Count == 1)
            {
              //If there is one edge left, it could be a seam. We'll say it's open.
              openSegs.Add(pool.First);
              break;
            }

            var first = pool.First;
            // Removes first from the candidates so GrowLoop cannot reuse it.
            var others = pool.Pop(first);
            var links = new Links(first);
            // Returns either a closed loop or just first unchanged. A partial chain is never
            // returned.
            links = links.GrowLoop(others, tol, atol);

            // Pop matches by reference; the loop holds the same Link objects as the pool, so they
            // are removed. Since first is always removed, the pool shrinks and the while loop
            // ends.
            foreach(var link in links.All)
            {
              pool = pool.Pop(link);
            }

            if(links.IsClosedLoop(tol, atol))
            {
              closedSegs.AddRange(links.All);
            }
            else
            {
              // Any link not in a closed loop is reported open.
              openSegs.AddRange(links.All);
            }
          }

          access.SetDataList(0, closedSegs.ConvertAll(link => link.Edge.DuplicateCurve()));
          access.SetDataList(1, closedSegs.ConvertAll(link => link.Edge.EdgeIndex));
          access.SetDataList(2, openSegs.ConvertAll(link => link.Edge.DuplicateCurve()));
          access.SetDataList(3, openSegs.ConvertAll(link => link.Edge.EdgeIndex));
        }

        /// <summary>
        /// Represent a curve that can be reoriented and can answer if 
        /// it can link to and from other curves or not.
        /// </summary>
        public sealed class Link
        {
          private readonly Point3d _point0;
          private readonly Point3d _point1;
          private readonly Vector3d _tangent0;
          private readonly Vector3d _tangent1;
          
          public Link(BrepEdge edge)
          {
            Edge       = edge ?? throw new ArgumentNullException(nameof(edge));
            _point0    = edge.PointAtStart;
            _point1    = edge.PointAtEnd;
            _tangent0  = edge.TangentAtStart;
            _tangent1  = edge.TangentAtEnd;
            Reversed   = false;
          }

          /// <summary>
          /// Underlying edge of the link.
          /// </summary>
          public BrepEdge Edge
          {
            get;
          }

          /// <summary>
          /// Is this link reversed?
          /// </summary>
          public bool Reversed
          {
            get; private set;
          }

          /// <summary>
          /// Start point of the link, relative to its orientation.
          /// </summary>
          public Point3d Point0
          {
            get
            {return Reversed ? _point1 : _point0;}
          }

          /// <summary>
          /// End point of the link, relative to its orientation.
          /// </summary>
          public Point3d Point1
          {
            get
            {return Reversed ? _point0 : _point1;}
          }

          /// <summary>
          /// Start tangent of the link, relative to its orientation.
          /// </summary>
          public Vector3d Tangent0
          {
            // When reversed, the new start is the old end and the tangent points the other way.
            get
            {return Reversed ? -_tangent1 : _tangent0;}
          }

          /// <summary>
          /// End tangent of the link, relative to its orientation.
          /// </summary>
          public Vector3d Tangent1
          {
            get
            {return Reversed ? -_tangent0 : _tangent1;}
          }

          /// <summary>
          /// Test to see if edge connects to the other provided link.
          /// If edge's start point connects to other's end point, then...
          /// ..spatial location (within tolerance) as well as 
          /// start and end tangents (within angular tolerance) are compared
          /// to provide an easy and quick result.
          /// Be aware: this result is fickle - there is no curvature test,
          /// only point location and tangent direction.
          /// </summary>
          /// <param name="link">Link to connect to</param>
          /// <param name="tolerance">Tolerance for point comparison.</param>
          /// <param name="angleTolerance">Angle tolerance for tangent comparison.</param>
          public bool Continues(Link link, double tolerance, double angleTolerance)
          {
            Reversed = true;
            if(IsG1(link.Point1, Point0, link.Tangent1, Tangent0, tolerance, angleTolerance))
            {
              return true;
            }

            Reversed = false;
            if(IsG1(link.Point1, Point0, link.Tangent1, Tangent0, tolerance, angleTolerance))
            {
              return true;
            }
            return false;
          }

          /// <summary>
          /// G1 here means positions within tol and tangent directions within angTol. Curvature is
          /// not checked.
          /// </summary>
          private static bool IsG1(Point3d p0, Point3d p1, Vector3d t0, Vector3d t1, double tol, double angTol)
          {
            if(p0.DistanceTo(p1) > tol) {return false;}
            if(Vector3d.VectorAngle(t0, t1) > angTol) { return false; }
            return true;
          }
        }

        /// <summary>
        /// Immutable list of links. Always use the returned Links
        /// from add or grow operations instead of references to the original object.
        /// </summary>
        public sealed class Links
        {
          private readonly Link[] _array;

          /// <summary>
          /// Construct a links collection around a single link.
          /// </summary>
          /// <param name="link">Single link.</param>
          public Links(Link link)
            : this(new []{link})
          {
            if(link == null)
            {
              throw new ArgumentNullException(nameof(link));
            }
          }

          /// <summary>
          /// Construct a links collection around an enumerable collection of links.
          /// </summary>
          /// <param name="links">Collection of Links.</param>
          public Links(IEnumerable<Link> links)
            : this(links.ToArray())
          {
            // Each element is checked because the chained constructor has already copied the
            // array.
            foreach(var l in _array)
            {
              if(l == null)
              {
                throw new ArgumentNullException(nameof(links));
              }
            }
          }

          private Links(Link[] array)
          {
            _array = array;
            Count = array.Length;
          }

          /// <summary>
          /// How many links are here? 
          /// </summary>
          public int Count
          {
            get;
          }

          /// <summary>
          /// If there are links, return their edge indices in order.
          /// </summary>
          public int[] Indices
          {
            get
            {
              if(_array == null || _array.Length == 0) { return new int[0]; }

              var indices = new int[_array.Length];

              for(var i = 0; i < _array.Length; i++)
              {
                indices[i] = _array[i].Edge.EdgeIndex;
              }

              return indices;
            }
          }

          /// <summary>
          /// Iterates through all links, addressing each one.
          /// </summary>
          public IEnumerable<Link> All
          {
            get
            {
              foreach(var l in _array)
              {yield return l;}
            }
          }

          /// <summary>
          /// Adds a link to the set. Always use the object returned from this call
          /// instead of any references to the object you currently possess.
          /// </summary>
          public Links Push(Link link)
          {
            if(link == null) { throw new ArgumentNullException(nameof(link)); }
            // Only reached if Count is 0, which the public constructors allow only when given an
            // empty collection.
            if(Count == 0) { return new Links(new []{link}); }

            var array = new Link[Count+1];

            Array.Copy(_array, array, Count);
            array[Count] = link;

            return new Links(array);
          }

          /// <summary>
          /// Pops a eddge off the set.
          /// </summary>
          /// <param name="link">Link to remove</param>
          /// <returns>Links, minus the provided link, or unchanged if the link was not in the set.</returns>
          public Links Pop(Link link)
          {
            // Returns the same instance when the collection is empty or the link is absent, so
            // callers can compare references.
            if(Count == 0) { return this; }
            var index = -1;

            // Using ref equality for speed.
            for(var i = 0; i < _array.Length; i++)
            {
              if (ReferenceEquals(link, _array[i]))
              {
                index = i;
                break;
              }
            }

            if(index < 0) { return this; }
            var array = new Link[Count - 1];

            var pos = 0;
            for(var i = 0; i < _array.Length; i++)
            {
              if(i != index)
              {
                array[pos++] = _array[i];
              }
            }
            
            return new Links(array);

          }

          /// <summary>
          /// First member of the links list.
          /// </summary>
          public Link First
          {
            get
            {
              if(Count == 0)
              {
                throw new InvalidOperationException("连锁为空。");
              }

              return _array[0];
            }
          }

          /// <summary>
          /// Last member of the links list.
          /// </summary>
          public Link Last
          {
            get
            {
              if(Count == 0)
              {
                throw new InvalidOperationException("连锁为空。");
              }

              return _array[_array.Length-1];
            }
          }

          /// <summary>
          /// Do the links connect, in sequence, into a closed loop?
          /// </summary>
          /// <param name="tolerance">Geometric tolerance.</param>
          /// <param name="angleTolerance">Angle tolerance.</param>
          /// <returns>True if the links are a closed loop, False otherwise.</returns>
          public bool IsClosedLoop(double tolerance, double angleTolerance)
          {
            // A closed loop needs the first link to follow the last, for a single link as well as
            // a chain.
            if(Count == 0) { return false; }

            // Continues may flip First's orientation as a side effect.
            return First.Continues(Last, tolerance, angleTolerance);
          }

          /// <summary>
          /// Attempt to grow a closed contiguous loop by adding other links
          /// from the supplied pool of links, and removing it from 
          /// the supplied set of links.
          /// </summary>
          /// <param name="pool">Links that are available.</param>
          /// <param name="tolerance">Geometric tolerance.</param>
          /// <param name="angleTolerance">Tangent tolerance.</param>
          /// <returns>Links, possibly modified.</returns>
          public Links GrowLoop(Links pool, double tolerance, double angleTolerance)
          {
            if(Count == 0)
            {
              throw new InvalidOperationException("此方法至少需要一个单个链接。");
            }
            
            if(IsClosedLoop(tolerance, angleTolerance))
            {
              return this;
            }

            foreach(var other in pool.All)
            {
              Links otherPool;
              Links newLoop;

              if(other.Continues(Last, tolerance, angleTolerance))
              {
                // The recursive call sees a pool without this candidate, so no link is used twice
                // in one loop.
                otherPool = pool.Pop(other);
                newLoop = Push(other);
                newLoop = newLoop.GrowLoop(otherPool, tolerance, angleTolerance);

                if(newLoop.IsClosedLoop(tolerance, angleTolerance))
                {
                  return newLoop;
                }
              }
            }
            
            return this;
          }
        }
    }
}
