/*
 * Sorts the edges of one Brep by concavity and outputs three lists of edge indices: edges found
 * only convex, only concave, or both along their length. SolveInstance walks brep.Edges in order
 * and asks EdgeConcavity for two flags per edge, then files the index by which flags are set.
 * EdgeConcavity samples each edge at evenly spaced parameters and records whether any sample was
 * concave or convex. An edge that ends with neither flag set lands in no output list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;

using Rhino.Geometry;

namespace FilletEdgeComponents
{
    /// <summary>
    /// EdgesByConcavity生成器。
    /// </summary>
    public sealed class EdgesByConcavityComponent : GH_Component
    {
        /// <summary>
        /// EdgesByConcavity组件。
        /// </summary>
        public EdgesByConcavityComponent()
          : base("凸边", "EdgesCvx", "选择凹或凸brep边。", "曲面", "Util") { }

        /// <summary>
        /// 注册输入参数。
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
          pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
        }

        /// <summary>
        /// 注册输出参数。
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
          pManager.AddIntegerParameter("凸", "Cv", "完全凸边索引", GH_ParamAccess.list);
          pManager.AddIntegerParameter("凹", "Cc", "完全凹边索引", GH_ParamAccess.list);
          pManager.AddIntegerParameter("混杂", "Mx", "混杂凹陷边索引", GH_ParamAccess.list);
        }

        /// <summary>
        /// 获取图标。
        /// </summary>
        protected override Bitmap Icon
        {
          get
          {return CurveComponents.Properties.Resources.EdgesByConcavity_24x24;}
        }

        /// <summary>
        /// 组件GUID。
        /// </summary>
        public override Guid ComponentGuid
        {
          get { return new Guid("{8248DA39-0729-4E04-8395-267B3259BC2F}"); }
        }

        /// <summary>
        /// 暴露级别。
        /// </summary>
        public override GH_Exposure Exposure
        {
          get { return GH_Exposure.quinary|GH_Exposure.obscure; }
        }

        /// <summary>
        /// 核心解方法。
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess access)
        {
          var brep = default(Brep);

          if(!access.GetData(0, ref brep)) { return; }
          if(brep == null) { return; }

          var convIndex     = new List<int>();
          var concIndex     = new List<int>();
          var mixIndex      = new List<int>();

          for(var i = 0; i < brep.Edges.Count; i++)
          {
            var edge  = brep.Edges[i];

            // Both flags start false and only a sample can set them, so this pair alone decides
            // which list, if any, receives the index.
            EdgeConcavity(edge, out bool convex, out bool concave);

            // Mixed takes priority: an edge that is convex at one sample and concave at another
            // goes only into the mixed list, never into the other two.
            if(convex & concave)
            {
              mixIndex.Add(i);
            }
            else if(convex)
            {
              convIndex.Add(i);
            }
            else if(concave)
            {
              concIndex.Add(i);
            }
          }

          access.SetDataList(0, convIndex);
          access.SetDataList(1, concIndex);
          access.SetDataList(2, mixIndex);
        }

        /// <summary>
        /// Sets convex or concave to true when at least one sample along the edge reports that
        /// state; samples reporting anything else change neither flag.
        /// </summary>
        private static void EdgeConcavity(BrepEdge edge, out bool convex, out bool concave)
        {
          convex   = false;
          concave  = false;
          var faces = edge.AdjacentFaces();

          // Edges with one adjacent face, or with three or more, return here with both flags false
          // and so appear in no output.
          if(faces.Length != 2) { return; }

          // Sample density grows with the edge's spans and degree: for 2 spans of degree 3, count
          // is 30, giving 31 parameters from Domain.Min to Domain.Max inclusive, each step one
          // thirtieth of the domain.
          var count   = (edge.SpanCount * edge.Degree) * 5;
          var min     = edge.Domain.Min;
          var max     = edge.Domain.Max;

          for(var i = 0; i <= count; i++)
          {
            var t = (double)i / count;
            t     = min + (t * (max - min));
            // The second argument is the tolerance used for the concavity query at this parameter.
            var cvd  = edge.ConcavityAt(t, 0.001);

            if(cvd == Concavity.Concave)
            {
              concave = true;
            }
            else if(cvd == Concavity.Convex)
            {
              convex = true;
            }
          }
        }
    }
}
