/*
 * Finds which item in a list of geometry lies closest to a curve, and outputs the pair of closest
 * points and that item's index in the input list. Input items are sorted into points and other
 * geometry, each kept with a parallel list of original indices. All non-point geometry is searched
 * in one ClosestPoints call. The points are then tested one by one against the best distance so
 * far. A null item, an item that cannot be converted, or a mesh anywhere in the list stops the
 * whole solve with a warning.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Collections;

namespace AnalysisComponents
{
    public class Component_CurveNearestObject : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveNearestObject class.
        /// </summary>
        public Component_CurveNearestObject() : base("曲线最近对象", "CrvNear", "查找最近曲线的对象", "曲线", "Analysis")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要用于搜索的曲线", GH_ParamAccess.item);
            pManager.AddGeometryParameter("几何体", "G", "要搜索的形状", GH_ParamAccess.list);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("点A", "A", "曲线上离最邻近对象最相近的点", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "最近对象上离曲线最相近的点", GH_ParamAccess.item);
            pManager.AddIntegerParameter("索引", "I", "最近形状的索引", GH_ParamAccess.item);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">The DA object can be used to retrieve data from input parameters and 
        /// to store data in output parameters.</param>
        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            #region input
            Curve C = null;
            List<IGH_GeometricGoo> iggbs = new List<IGH_GeometricGoo>();
            if (!DA.GetData(0, ref C)) { return; }
            if (!DA.GetDataList(1, iggbs)) { return; }
            #endregion

            #region convert
            // gbs[k] came from input index gbI[k], and pts[k] from ptI[k]. Each list is sized to
            // the full input count because every item may land in the same list.
            List<Rhino.Geometry.GeometryBase> gbs = new List<GeometryBase>(iggbs.Count);
            List<int> gbI = new List<int>(iggbs.Count);
            List<Point3d> pts = new List<Point3d>(iggbs.Count);
            List<int> ptI = new List<int>(iggbs.Count);
            for (int i = 0; i < iggbs.Count; i++)
            {
                IGH_GeometricGoo igg = iggbs[i];
                // A single null entry rejects the whole list rather than being skipped.
                if (igg == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "此组件不支持空值(null)项列表。");
                    return;
                }
                GeometryBase gbase = GH_Convert.ToGeometryBase(igg);
                if (gbase == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("此几何体类型不被支持({0})", igg.TypeName));
                    return;
                }

                // Meshes are rejected before the point check, so they never reach either list.
                if (gbase is Mesh)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "网格尚未被支持，抱歉。");
                    return;
                }

                //含"点"的单独的列表，以便使用ClosestPoint测试接近率
                Rhino.Geometry.Point locPoint = gbase as Rhino.Geometry.Point;
                // Example: input [curve, point, brep] gives gbs = {curve, brep} with gbI = {0, 2},
                // and pts = {point} with ptI = {1}.
                if (locPoint != null)
                {
                    pts.Add(locPoint.Location);
                    ptI.Add(i);
                    continue;
                }

                //原有的测试过程
                gbI.Add(i);
                gbs.Add(gbase);
            }
            #endregion

            // An empty input list also ends here, with a remark and no outputs.
            if (pts.Count + gbs.Count == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "过滤后无有效的对象。");
                return;
            }

            Point3d cpC = Point3d.Origin;
            // cp starts very far away and idx at -1. If there is no non-point geometry, or its
            // search fails, the starting distance is huge, so any point within reach replaces it.
            Point3d cp = new Point3d(1e24, 1e24, 1e24);
            int idx = -1;

            #region search  
            if (gbs.Count > 0)
            {
                if (C.ClosestPoints(gbs, out cpC, out cp, out idx))
                {
                    // ClosestPoints reports a position in gbs, which gbI maps back to the input
                    // index; with the example above, 1 becomes 2.
                    idx = gbI[idx];
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "曲线最近形状操作失败。");
                }
            }

            // cpDist holds the best distance so far and also caps the per-point search below.
            double cpDist = cpC.DistanceTo(cp);
            //处理这个作为一个孤零零的点
            for (int j = 0; j < pts.Count; j++)
            {
                double t;
                // The maximum-distance argument makes ClosestPoint return false for points farther
                // than the current best, so those are skipped without evaluation.
                if (C.ClosestPoint(pts[j], out t, cpDist))
                {
                    Point3d p = C.PointAt(t);
                    double dist = p.DistanceTo(pts[j]);
                    // The comparison is strict, so on a tie the earlier result stays: non-point
                    // geometry beats an equally distant point, and an earlier point beats a later
                    // one.
                    if (dist < cpDist)
                    {
                        cpDist = dist;
                        cpC = p;
                        cp = pts[j];
                        idx = ptI[j];
                    }
                }
            }

            // idx stays -1 only when no non-point pair was found and no point came within cpDist.
            if (idx == -1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "最近点搜索未发现任何接近对。");
                return;
            }
            #endregion

            #region output
            DA.SetData(0, cpC);
            DA.SetData(1, cp);
            DA.SetData(2, idx);
            #endregion
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.CurveCO_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{748F214A-BC64-4556-9DA5-4FA59A30C5C7}"); }
        }
    }
}
