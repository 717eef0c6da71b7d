/*
 * Computes two centers of a curve that converts to a polyline. The first is the plain average of
 * its vertices; the second is the length-weighted average of its edge midpoints. A curve that is
 * not a polyline raises a warning and gets no output. The component is hidden from the toolbar.
 */
using CurveComponents.Properties;
using System;
using System.Drawing;
using System.Windows.Forms;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using Rhino.UI;
using Rhino.UI.Controls;
using Rhino.Commands;

namespace AnalysisComponents
{
    [Obsolete]
    public class Component_PolygonCenterPoint_OBSOLETE_AS_WELL : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_PolygonCenterPoint_OBSOLETE_AS_WELL()
          : base("多边形中心", "PCen", "查找多重直线的中心点(平均值)。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "P", "要平均的多重直线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("中心(点)", "Cv", "多重直线顶点的平均值", GH_ParamAccess.item);
            pManager.AddPointParameter("中心(边)", "Ce", "多重直线边的平均值", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Curve co = null;
            if (false == DA.GetData(0, ref co))
                return;

            Polyline pl;

            if (false == co.TryGetPolyline(out pl))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法将输入曲线转换为多重直线");
                return;
            }

            Point3d cenPts = Point3d.Origin;
            Point3d cenEdg = Point3d.Origin;
            double totalLen = 0.0;

            // A closed polyline repeats its first point at the end, so that last point is skipped
            // here and the divisor below is Count - 1; e.g. a closed square stored as 5 points
            // averages its 4 corners.
            for (int i = 0; i < pl.Count; i++)
            {
                if (i == pl.Count - 1 && pl.IsClosed)
                    break;

                cenPts += pl[i];
            }

            // Unlike the vertex loop, this loop uses every edge, including a closed polyline's
            // closing edge.
            for (int i = 0; i < pl.Count - 1; i++)
            {
                var pt0 = pl[i];
                var pt1 = pl[i + 1];

                var dist = pt0.DistanceTo(pt1);
                totalLen += dist;

                // Each edge midpoint is weighted by its edge length, which gives the centroid of
                // the polyline as a wire; e.g. edges (0,0)-(2,0) and (2,0)-(2,1) give ((1,0)*2 +
                // (2,0.5)*1)/3 = (1.33, 0.17).
                cenEdg += 0.5 * (pt0 + pt1) * dist;
            }

            if (pl.IsClosed)
                cenPts /= (pl.Count - 1);
            else
                cenPts /= pl.Count;

            // totalLen is the sum of the edge lengths, so this completes the weighted average.
            cenEdg /= totalLen;

            DA.SetData(0, cenPts);
            DA.SetData(1, cenEdg);
        }

        public override GH_Exposure Exposure
        {
            // Hidden, so the component is not offered on the toolbar.
            get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{87E7F480-14DC-4478-B1E6-2B8B035D9EDC}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.PolygonCenter_24x24;
            }
        }
    }
}
