/*
 * Builds a regular polygon from one edge given by two points, with a third point choosing which
 * side of the edge the polygon grows toward, and outputs its center and two radii. The plane is
 * spanned by the edge and the third point. The center sits the apothem distance from the edge
 * midpoint, and the remaining vertices come from rotating the first edge point about that center.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    /// <summary>
    /// Create a polygon from it's basic characteristics.
    /// </summary>
    public class Component_PolygonEdge : GH_Component
    {
        public Component_PolygonEdge(): base("多边形边", "PolEdge", "从单个边创建多边形。", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("边起点", "E0", "多边形基准面", GH_ParamAccess.item);
            pManager.AddPointParameter("边终点", "E1", "多边形半径(从中心到尖端的距离)。", GH_ParamAccess.item);
            pManager.AddPointParameter("平面点", "P", "分段数", GH_ParamAccess.item);
            pManager.AddIntegerParameter("分段", "S", "分段数", GH_ParamAccess.item, 6);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多边形", "P", "多边形", GH_ParamAccess.item);
            pManager.AddPointParameter("中心", "C", "多边形中心", GH_ParamAccess.item);
            pManager.AddNumberParameter("角半径", "Rc", "中心到多边形角的距离", GH_ParamAccess.item);
            pManager.AddNumberParameter("边半径", "Rc", "中心到边中点的距离", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess access)
        {
            Point3d p0 = Point3d.Unset;
            Point3d p1 = Point3d.Unset;
            Point3d p2 = Point3d.Unset;
            int oldcount = 0;

            if (!access.GetData(0, ref p0)) return;
            if (!access.GetData(1, ref p1)) return;
            if (!access.GetData(2, ref p2)) return;
            if (!access.GetData(3, ref oldcount)) return;

            if (!p0.IsValid)
                return;
            if (!p1.IsValid)
                return;
            if (!p2.IsValid)
                return;
            if (oldcount < 3)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多边形必须至少有3个边。");
                return;
            }

            Vector3d e0e1 = p1 - p0;
            if (e0e1.IsTiny())
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "边长不能为0。");
                return;
            }

            Vector3d e0p2 = p2 - p0;
            if (e0p2.IsTiny())
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "平面点与边不能共线。");
                return;
            }

            // IsParallelTo returns nonzero for both parallel and antiparallel directions within
            // 0.1 degrees, so a plane point anywhere on the edge's line is rejected.
            if (e0p2.IsParallelTo(e0e1, RhinoMath.ToRadians(0.1)) != 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "平面点与边不能共线。");
                return;
            }

            // The plane's origin is p0 and its X axis runs along the edge; the Y axis turns toward
            // p2, so the polygon lies on p2's side.
            Plane plane = new Plane(p0, e0e1, p2 - p0);
            if (!plane.IsValid)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "此三点未定义有效的平面。");
                return;
            }

            // theta is half the central angle of one edge, pi / n.
            double theta = Math.PI / oldcount;
            double tanT = Math.Tan(theta);

            // Despite their names, radiusEdge is half the edge length and radiusCorner is the
            // apothem, (half edge)/tan(pi/n). Example: 6 sides with edge length 2 give theta 30
            // degrees, an apothem of 1/tan30 ≈ 1.732, and a center-to-corner distance of sqrt(1 +
            // 3) = 2.
            double radiusEdge = 0.5 * e0e1.Length;
            double radiusCorner = radiusEdge / tanT;

            // In plane coordinates, the center lies above the edge midpoint at the apothem's
            // height.
            Point3d center = plane.PointAt(radiusEdge, radiusCorner);

            Polyline polyline = new Polyline(oldcount + 1);
            polyline.Add(p0);
            polyline.Add(p1);

            // Vertex i is p0 rotated by 2*theta*i, because a 2*theta turn about the center carries
            // p0 onto p1. The last step, i = n, is a full turn back to p0 that closes the
            // polyline, which is why it was sized n + 1.
            for (int i = 2; i <= oldcount; i++)
            {
                Transform rotation = Transform.Rotation(theta * 2 * i, plane.ZAxis, center);
                Point3d next = p0;
                next.Transform(rotation);
                polyline.Add(next);
            }

            access.SetData(0, polyline);
            access.SetData(1, center);
            // Output 2 receives the center-to-p0 distance, the corner radius, and output 3
            // receives the apothem, matching their descriptions rather than the variable names.
            access.SetData(2, center.DistanceTo(plane.Origin));
            access.SetData(3, radiusCorner);
        }

        public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;
        public override Guid ComponentGuid => new Guid("{F4568CE6-AADE-4511-8F32-F27D8A6BF9E9}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.Polygon_Edge_24x24;
    }
}
