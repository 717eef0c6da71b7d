using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
    //固件替代
    public class Component_PointInRegions : GH_Component
    {
        public Component_PointInRegions() : base("多曲线内点", "InCurves", "测试点关于多个封闭曲线的包容性", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "用于包含测试的点", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线", "C", "边界区域(仅封闭曲线)", GH_ParamAccess.list);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddIntegerParameter("关系", "R", "点/区域关系(0=外部,1=重合,2=内部)", GH_ParamAccess.item);
            pManager.AddIntegerParameter("索引", "I", "第一个区域所包含点的索引", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P'", "投影到区域平面上是点。", GH_ParamAccess.item);
            pManager.HideParameter(2);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            #region input
            Point3d P = Point3d.Unset;
            List<Curve> Crvs = new List<Curve>();
            if (!DA.GetData(0, ref P)) { return; }
            if (!DA.GetDataList(1, Crvs)) { return; }

            if (!P.IsValid) { return; }

            // An empty list skips the loop and gives the outside result directly.
            if (Crvs.Count == 0)
            {
                DA.SetData(0, 0); 
                DA.SetData(1, -1);
                DA.SetData(2, P);
                return;
            }
            #endregion

            #region solve
            for (int i = 0; i < Crvs.Count; i++)
            {
                if (Crvs[i] == null) { continue; }

                // 确定一个适宜调查的平面 - 优先材料是WorldXY
                BoundingBox cbbox = Crvs[i].GetBoundingBox(false);
                Plane crvPl = Plane.WorldXY;
                if (!Crvs[i].TryGetPlane(out crvPl, cbbox.Min.DistanceTo(cbbox.Max))) { crvPl = Plane.WorldXY; }
                // p feeds only the P' output; Contains below receives the input point P.
                Point3d p = crvPl.ClosestPoint(P);

                // 确定与区域的关系
                PointContainment ptCon = Crvs[i].Contains(P, crvPl, DocumentTolerance());

                // 按部就班地设置输出
                switch (ptCon)
                {
                    case PointContainment.Inside:
                        DA.SetData(0, 2);
                        DA.SetData(1, i);
                        DA.SetData(2, p);
                        return;
                    case PointContainment.Coincident:
                        DA.SetData(0, 1);
                        DA.SetData(1, i);
                        DA.SetData(2, p);
                        return;
                }
            }

            //与之前不重合，则设置为缺省的"Outside"
            DA.SetData(0, 0);
            DA.SetData(1, -1);
            // In the default case P' is the input point itself, because no single curve plane
            // applies.
            DA.SetData(2, P);
            #endregion
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quinary | GH_Exposure.obscure; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.CurvesPointRelation_24x24;
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{0B04E8B9-00D7-47a7-95C3-0D51E654FE88}"); }
        }
    }
}
