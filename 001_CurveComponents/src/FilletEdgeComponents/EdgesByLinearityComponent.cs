/*
 * Selects Brep edges by how far they stray from a straight line, keeping those whose largest
 * deviation lies in an inclusive range. For each edge, EdgeChecker.Check samples points evenly
 * along it, fits a line to them and takes the greatest distance from any sample to that line.
 * SolveInstance hands Check to FilletEdgeComponent.BrepEdges as the per-edge test and outputs the
 * matching curves and indices that come back.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;

using Rhino.Geometry;

namespace FilletEdgeComponents
{
    /// <summary>
    /// EdgesByLinearity生成器。
    /// </summary>
    public sealed class EdgesByLinearityComponent : GH_Component
    {
        /// <summary>
        /// EdgesByLinearity组件。
        /// </summary>
        public EdgesByLinearityComponent()
          : base("边从线性", "EdgesLin", "基于线性选择brep边", "曲面", "Util") { }

        /// <summary>
        /// 注册输入参数。
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
          pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
          pManager.AddNumberParameter("最小值", "L-", "所含边的最小线性偏差。", GH_ParamAccess.item, 0);
          pManager.AddNumberParameter("最大值", "L+", "所含边的最大线性偏差。", GH_ParamAccess.item, 1);
        }

        /// <summary>
        /// 注册输出参数。
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
          pManager.AddCurveParameter("边", "E", "找到的边", GH_ParamAccess.list);
          pManager.AddIntegerParameter("索引", "I", "边索引", GH_ParamAccess.list);
        }

        /// <summary>
        /// 获取图标。
        /// </summary>
        protected override Bitmap Icon
        {
          get
          {return CurveComponents.Properties.Resources.EdgesByLinearity_24x24;}
        }

        /// <summary>
        /// 组件GUID。
        /// </summary>
        public override Guid ComponentGuid
        {
          get { return new Guid("{E4FF8101-73C9-4802-8C5D-704D8721B909}"); }
        }

        /// <summary>
        /// 暴露级别。
        /// </summary>
        public override GH_Exposure Exposure
        {
          get { return GH_Exposure.quinary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// 核心解方法。
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess access)
        {
          var brep           = default(Brep);
          var min            = 0.0;
          var max            = Double.MaxValue;

          if(!access.GetData(0, ref brep)) { return; }
          if(!access.GetData(1, ref min)) { return; }
          if(!access.GetData(2, ref max)) { return; }
          if(brep == null) { return; }

          var checker = new EdgeChecker(min, max);
          Curve[] edges;
          int[] indices;

          FilletEdgeComponent.BrepEdges(brep, checker.Check, out edges, out indices);

          access.SetDataList(0, edges);
          access.SetDataList(1, indices);
        }

        private class EdgeChecker
        {
          private readonly double _min;
          private readonly double _max;


          public EdgeChecker(double min, double max)
          {
            _min = min;
            // The upper bound is raised to at least 1e-12, so a maximum of 0 or below still admits
            // edges whose measured deviation is effectively zero.
            _max = Math.Max(max, 1e-12);
          }

          public bool Check(BrepEdge edge)
          {
            // Sampling grows with the edge's spans and degree: for 1 span of degree 1, spanLen is
            // 10 and 11 points are taken, from Domain.Min to Domain.Max inclusive.
            var spanLen = (edge.SpanCount * edge.Degree) * 10;
            var count   = spanLen + 1;
            var pts     = new Point3d[count];
            var min     = edge.Domain.Min;
            var max     = edge.Domain.Max;

            for(var i = 0; i <= spanLen; i++)
            {
              var t = (double)i / spanLen;
              t     = min + (t * (max - min));
              pts[i] = edge.PointAt(t);
            }

            Line fit;
            // If no line can be fitted to the samples, the edge is rejected whatever the bounds
            // are.
            if (Line.TryFitLineToPoints(pts, out fit))
            {
              // Starting at double.MinValue lets the first measured distance always replace it.
              var devMax = double.MinValue;

              foreach (var pt in pts)
              {
                // Passing false measures to the infinite line rather than to the fitted segment,
                // so points beyond the segment's ends are not measured to an endpoint.
                var fd = fit.DistanceTo(pt, false);
                devMax = Math.Max(devMax, fd);
              }

              // Both bounds are inclusive; a straight edge has a deviation near 0 and passes the
              // default range of 0 to 1.
              return devMax >= _min & devMax <= _max ;
            }

            return false;
          }
        }
    }
}
