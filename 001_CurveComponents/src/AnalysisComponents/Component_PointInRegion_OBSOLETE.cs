using System;
using System.Drawing;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace AnalysisComponents
{
    /// <summary>
    /// Kept hidden so existing definitions still load; its output codes (0 coincident, 1 inside, 2
    /// outside) differ from the replacement component, so do not swap the GUID.
    /// </summary>
    [Obsolete]
    public class Component_PointInRegion_OBSOLETE : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_PointInRegion_OBSOLETE class.
        /// </summary>
        public Component_PointInRegion_OBSOLETE() : base("Containment", "Con", "Test a point for curve region containment.", "曲线", "Analysis")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "用于区域包含测试的点", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线", "C", "边界区域(仅封闭曲线)", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddIntegerParameter("关系", "R", "Point/Region relationship (0 = coincident, 1 = inside, 2 = outside)", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P'", "投影到区域平面上是点。", GH_ParamAccess.item);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">The DA object can be used to retrieve data from input parameters and 
        /// to store data in output parameters.</param>
        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            Point3d P = Point3d.Unset;
            Curve C = null;
            if (!DA.GetData(0, ref P)) { return; }
            if (!DA.GetData(1, ref C)) { return; }

            if (!P.IsValid) { return; }

            // 确定一个适宜调查的平面 - 优先材料是WorldXY
            BoundingBox cbbox = C.GetBoundingBox(false);
            Plane crvPl = Plane.WorldXY;
            // The bounding box diagonal is the planarity tolerance, so almost any curve is
            // accepted as planar; if no plane is found, WorldXY is used.
            if (!C.TryGetPlane(out crvPl, cbbox.Min.DistanceTo(cbbox.Max))) { crvPl = Plane.WorldXY; }
            // The point is projected onto the curve plane first so the containment test and the P'
            // output use the same point.
            P = crvPl.ClosestPoint(P);
            DA.SetData(1, P);

            // 确定与区域的关系
            PointContainment ptCon = C.Contains(P, crvPl, DocumentTolerance());

            // 按部就班地设置输出
            if (ptCon == PointContainment.Inside)
            {
                DA.SetData(0, 1);
            }
            else if (ptCon == PointContainment.Coincident)
            {
                DA.SetData(0, 0);
            }
            else if (ptCon == PointContainment.Outside)
            {
                // These codes must stay as they are: existing definitions using this hidden
                // component depend on 0 = coincident, 1 = inside, 2 = outside.
                DA.SetData(0, 2);
            }
            else
            {
                // Reached for Unset or any other value; no relation output is set in that case.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线点关系不能确定。");
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.CurvePointRelation_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{C076845A-1A09-4a95-BDCB-CB31C0936C99}"); }
        }
    }
}
