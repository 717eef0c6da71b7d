/*
 * Selects Brep edges whose tangent stays within an angle of at least one given direction vector
 * along the whole edge. BeforeSolveInstance reads whether the angle input is shown in degrees, and
 * SolveInstance uses that flag to convert the angle to radians before testing. Each edge is
 * checked against every direction with EdgeDirection, and an edge that matches at least one is
 * output together with its index and a comma-separated list of the matching direction indices.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

using Rhino;
using Rhino.Geometry;

namespace FilletEdgeComponents
{
    /// <summary>
    /// EdgesByDirection生成器。
    /// </summary>
    public sealed class EdgesByDirectionComponent : GH_Component
    {
        /// <summary>
        /// Whether input 3 is shown in degrees; written in BeforeSolveInstance and read in
        /// SolveInstance.
        /// </summary>
        private bool _degrees;

        /// <summary>
        /// EdgesByDirection组件。
        /// </summary>
        public EdgesByDirectionComponent()
          : base("边从方向", "EdgesDir", "基于边方向选择brep边", "曲面", "Util") { }

        /// <summary>
        /// 注册输入参数。
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
          pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
          pManager.AddVectorParameter("方向", "D", "要过滤的方向", GH_ParamAccess.list);
          pManager.AddBooleanParameter("优角", "R", "若true,角度测试会包含优角", GH_ParamAccess.item, true);
          pManager.AddNumberParameter("角度", "A", "方向角度公差", GH_ParamAccess.item, 0);
          // Marking input 3 as an angle parameter lets the user switch it between radians and
          // degrees, which UseDegrees later reports.
          var param = pManager[3] as Param_Number;

          if(param != null)
          {
            param.AngleParameter = true;
          }
        }

        /// <summary>
        /// 注册输出参数。
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
          pManager.AddCurveParameter("边", "E", "找到的边", GH_ParamAccess.list);
          pManager.AddIntegerParameter("索引", "I", "边索引", GH_ParamAccess.list);
          pManager.AddTextParameter("映射", "M", "每边的方向映射", GH_ParamAccess.list);
        }

        /// <summary>
        /// 获取图标。
        /// </summary>
        protected override Bitmap Icon
        {
          get
          {return CurveComponents.Properties.Resources.EdgesByDirection_24x24;}
        }

        /// <summary>
        /// 组件GUID。
        /// </summary>
        public override Guid ComponentGuid
        {
          get { return new Guid("{64FF9813-8FE8-4708-AC9F-61B825213E83}"); }
        }

        /// <summary>
        /// 暴露级别。
        /// </summary>
        public override GH_Exposure Exposure
        {
          get { return GH_Exposure.quinary|GH_Exposure.obscure; }
        }

        /// <summary>
        /// 在计算前处理参数。
        /// </summary>
        protected override void BeforeSolveInstance()
        {
          // Reset to false first so that, if the cast below fails, the angle is treated as
          // radians.
          _degrees = false;
          var param = Params.Input[3] as Param_Number;

          if(param != null)
          {
            _degrees = param.UseDegrees;
          }
        }

        /// <summary>
        /// 核心解方法。
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess access)
        {
          var brep           = default(Brep);
          var dirs           = new List<Vector3d>();
          var reflex         = true;
          var angle          = 0.0;

          if(!access.GetData(0, ref brep)) { return; }
          if(!access.GetDataList(1, dirs)) { return; }
          if(!access.GetData(2, ref reflex)) { return; }

          // If the angle cannot be read, the document angle tolerance, already in radians, is used
          // and no conversion is applied.
          if(!access.GetData(3, ref angle))
          {
            angle = DocumentAngleTolerance();
          }
          else if(_degrees)
          {
            angle = RhinoMath.ToRadians(angle);
          }

          if(brep == null) { return; }
          if(dirs.Count == 0) { return; }

          // A floor of 0.01 degrees keeps an angle of 0, the input's default, from demanding exact
          // alignment: 0 becomes about 0.000175 radians.
          angle           = Math.Max(angle, RhinoMath.ToRadians(0.01));
          var edgeCount   = brep.Edges.Count;
          var edges       = new List<Curve>();
          var indices     = new List<int>();
          var maps        = new List<string>();

          for(var i = 0; i < edgeCount; i++)
          {
            var edge = brep.Edges[i];
            var map  = new List<int>();

            for(var j = 0; j < dirs.Count; j++)
            {
              if(EdgeDirection(edge, dirs[j], reflex, angle)) { map.Add(j); }
            }

            // Edges that match no direction are dropped; an edge matching directions 0 and 2 gets
            // the map entry "0,2", at the same list position as its curve and index.
            if(map.Count > 0)
            {
              edges.Add(edge.DuplicateCurve());
              indices.Add(edge.EdgeIndex);
              maps.Add(string.Join(",", map));
            }
          }

          access.SetDataList(0, edges);
          access.SetDataList(1, indices);
          access.SetDataList(2, maps);
        }

        /// <summary>
        /// Returns false at the first sampled tangent that deviates more than angle from dir, and
        /// true only when every sample, both ends included, is within it.
        /// </summary>
        private static bool EdgeDirection(Curve edge, Vector3d dir, bool reflex, double angle)
        {
          var count = edge.SpanCount * edge.Degree * 5;
          var min   = edge.Domain.Min;
          var max   = edge.Domain.Max;

          for(var i = 0; i <= count; i++)
          {
            var t = (double)i / count;
            t     = min + (t * (max - min));
            var dT = edge.TangentAt(t);
            var a  = Vector3d.VectorAngle(dT, dir);

            // VectorAngle yields 0 to π; with reflex set, angles past a right angle are folded, so
            // a tangent at 170 degrees to dir counts as 10 degrees and an edge running opposite to
            // dir still matches.
            if(a > RhinoMath.HalfPI)
            {
              if(reflex) { a = Math.PI - a; }
            }

            if(a > angle) { return false; }
          }

          return true;
        }
    }
}
