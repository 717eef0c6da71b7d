/*
 * Intersects a single line with a single plane synchronously and outputs the hit point, its
 * parameter on the line and its uv coordinates on the plane. Missing or invalid inputs, or no
 * intersection, leave all outputs empty.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
    // Example: Perform simple line-plane intersection.
    public class Component_LinePlaneIntersection : GH_Component
    {
        public Component_LinePlaneIntersection() : base("直线|平面", "PLX", "解算直线和平面的交叉结果", "Intersect", "Mathematical") { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddLineParameter( "直线", "L", "基准直线", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "交叉平面", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter(  "点",  "P",  "交叉结果",      GH_ParamAccess.item);
            pManager.AddNumberParameter( "参数L", "t",  "无限长直线上的参数{t}", GH_ParamAccess.item);
            pManager.AddPointParameter(  "参数P", "uv", "平面上的参数{uv}", GH_ParamAccess.item);
            pManager.HideParameter(2);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Line line = Line.Unset;
            Plane plane = Plane.Unset;
            if (!DA.GetData(0, ref line)) { return; }
            if (!DA.GetData(1, ref plane)) { return; }

            if (!line .IsValid) { return; }
            if (!plane.IsValid) { return; }

            // The line is treated as infinite, so line_t may fall outside 0..1. The call returns
            // false when there is no single intersection, such as for a line parallel to the
            // plane.
            if (!Intersection.LinePlane(line, plane, out double line_t))
                return;

            double u, v;
            // Example: a line from (0,0,-1) to (0,0,1) against the world XY plane gives line_t =
            // 0.5, the point (0,0,0) and uv (0,0).
            Point3d point = line.PointAt(line_t);
            plane.ClosestParameter(point, out u, out v);

            DA.SetData(0, point);
            DA.SetData(1, line_t);
            DA.SetData(2, new Point3d(u, v, 0.0));
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;
        public override Guid ComponentGuid => new Guid("{75D0442C-1AA3-47cf-BD94-457B42C16E9F}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.LinePlaneIntersection_24x24;
    }
}
