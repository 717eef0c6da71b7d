/*
 * Tests one point against one closed curve and reports 0 when outside, 1 when on the curve and 2
 * when inside, along with the point projected onto the test plane. The plane is the curve's own
 * plane when TryGetPlane succeeds, otherwise WorldXY. The point is projected before the test, so
 * its distance off the plane does not affect the result.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
    //固件替代
    public class Component_PointInRegion : GH_Component
    {
        public Component_PointInRegion() : base("曲线内点", "InCurve", "测试点关于封闭曲线的包容性", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "用于区域包含测试的点", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线", "C", "边界区域(仅封闭曲线)", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddIntegerParameter("关系", "R", "点/区域关系(0=外部,1=重合,2=内部)", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P'", "投影到区域平面上是点。", GH_ParamAccess.item);
            // Only the preview of the projected point is hidden; the output still carries data.
            pManager.HideParameter(1);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            Point3d P = Point3d.Unset;
            Curve C = null;
            if (!DA.GetData(0, ref P)) { return; }
            if (!DA.GetData(1, ref C)) { return; }

            // An unset point stops the solve before any output is set.
            if (!P.IsValid) { return; }

            // 确定一个适宜调查的平面 - 优先材料是WorldXY
            BoundingBox cbbox = C.GetBoundingBox(false);
            Plane crvPl = Plane.WorldXY;
            // The planarity tolerance is the bounding-box diagonal, which is loose. For a box from
            // (0,0,0) to (10,10,1) it is about 14.2, so a curve deviating far less than that still
            // gets a fitted plane.
            if (!C.TryGetPlane(out crvPl, cbbox.Min.DistanceTo(cbbox.Max))) { crvPl = Plane.WorldXY; }
            // P is overwritten with its projection; the same projected point feeds both P' and the
            // containment test.
            P = crvPl.ClosestPoint(P);
            DA.SetData(1, P);

            // 确定与区域的关系
            PointContainment ptCon = C.Contains(P, crvPl, DocumentTolerance());

            // 按部就班地设置输出
            switch (ptCon)
            {
                // The enum is remapped to 2 inside, 1 coincident and 0 outside; DocumentTolerance
                // decides how near counts as coincident.
                case PointContainment.Inside:
                    DA.SetData(0, 2); break;
                case PointContainment.Coincident:
                    DA.SetData(0, 1); break;
                case PointContainment.Outside:
                    DA.SetData(0, 0); break;
                case PointContainment.Unset:
                    // An undecided result only raises a warning and leaves R unset, while P' was
                    // already written.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线点关系不能确定。"); break;
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quinary | GH_Exposure.obscure; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.CurvePointRelation_24x24;
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{A72B0BD3-C7A7-458e-875D-09AE1624638C}"); }
        }
    }
}
