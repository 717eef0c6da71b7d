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
    /// <summary>
    /// This is an older vertex-average centre and is hidden. Files that hold its GUID still load
    /// it.
    /// </summary>
    [System.Obsolete]
    public class Component_PolygonCenterPoint_OBSOLETE : GH_Component
    {
        /// <summary>
        /// required empty constructor.
        /// Category represents the Tab in which the component will appear, 
        /// subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_PolygonCenterPoint_OBSOLETE()
          : base("多边形中心", "PCen", "查找多重直线的中心点(平均值)。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "P", "要平均的多重直线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("中心", "C", "Average of polyline.", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Curve co = null;
            if (false == DA.GetData(0, ref co))
                return;

            Polyline pl;

            // Only curves that are exactly polylines are accepted. Anything else gets a warning
            // and no output.
            if (false == co.TryGetPolyline(out pl))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法将输入曲线转换为多重直线");
                return;
            }

            Point3d cen = Point3d.Origin;
            for (int i = 0; i < pl.Count; i++)
            {
                // A closed polyline stores its first point again at the end, so the last point is
                // skipped to keep it from being counted twice.
                if (i == pl.Count - 1 && pl.IsClosed)
                    break;

                cen += pl[i];
            }

            // The divisor matches the number of points added. A closed square with 5 stored points
            // divides by 4.
            if (pl.IsClosed)
                cen /= (pl.Count - 1);
            else
                cen /= pl.Count;

            DA.SetData(0, cen);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{7BD7B551-CA79-4f01-B95A-7E9AB876F24D}"); }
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
