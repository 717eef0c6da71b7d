/*
 * Selects Brep edges whose length lies within an inclusive minimum and maximum. SolveInstance
 * reads the Brep and the two bounds and wraps the bounds in an EdgeLengthChecker. It then passes
 * the checker's Check method as the per-edge test to FilletEdgeComponent.BrepEdges, whose out
 * arguments supply the matching curves and their indices for the two outputs.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;

using Rhino.Geometry;

namespace FilletEdgeComponents
{
    /// <summary>
    /// EdgesByLength生成器。
    /// </summary>
    public sealed class EdgesByLengthComponent : GH_Component
    {

        /// <summary>
        /// EdgesByLength组件。
        /// </summary>
        public EdgesByLengthComponent()
          : base("边从长度", "EdgesLen", "基于长度选择brep边", "曲面", "Util") { }

        /// <summary>
        /// 注册输入参数。
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
          pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
          pManager.AddNumberParameter("最小值", "L-", "要包含的最小边长", GH_ParamAccess.item, 0.0);
          pManager.AddNumberParameter("最大值", "L+", "要包含的最大边长", GH_ParamAccess.item, 100.0);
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
          {return CurveComponents.Properties.Resources.EdgesByLength_24x24;}
        }

        /// <summary>
        /// 组件GUID。
        /// </summary>
        public override Guid ComponentGuid
        {
          get { return new Guid("{FF187E6A-84BC-4BB9-A572-B39006A0576D}"); }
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
          var brep = default(Brep);
          var min  = 0.0;
          var max  = Double.MaxValue;

          if(!access.GetData(0, ref brep)) { return; }
          if(!access.GetData(1, ref min)) { return; }
          if(!access.GetData(2, ref max)) { return; }

          if (brep == null) { return; }

          var checker = new EdgeLengthChecker(min, max);
          Curve[] edges;
          int[] indices;

          // Check is passed as a method group, so the bounds stored in checker decide each edge.
          FilletEdgeComponent.BrepEdges(brep, checker.Check, out edges, out indices);

          access.SetDataList(0, edges);
          access.SetDataList(1, indices);
        }

        /// <summary>
        /// Holds the two bounds so that Check can be handed out as a single-argument test on a
        /// BrepEdge.
        /// </summary>
        private class EdgeLengthChecker
        {
          private readonly double _min;
          private readonly double _max;


          public EdgeLengthChecker(double min, double max)
          {
            _min = min;
            _max = max;
          }

          public bool Check(BrepEdge edge)
          {
            var length = edge.GetLength();

            // Both ends are inclusive: with the defaults 0 and 100, an edge of length exactly 100
            // is kept and one of 100.001 is not; if min exceeds max, no edge passes.
            return length >= _min & length <= _max;
          }
        }
    }
}
