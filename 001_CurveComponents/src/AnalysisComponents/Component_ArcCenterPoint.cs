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
    /// This is the older centre-and-radius component. It is hidden but still loadable by its GUID.
    /// Component_DeconstructArc returns the full plane and the angle interval as well.
    /// </summary>
    [System.Obsolete]
    public class Component_ArcCenterPoint : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_ArcCenterPoint()
          : base("中心", "Cen", "Find the center point and radius of arcs and circles.", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Arc input also accepts circles, which is why a circle's centre and radius come out
            // here too.
            pManager.AddArcParameter("圆弧", "A", "Arc or Circle", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("中心", "C", "Center of arc or circle", GH_ParamAccess.item);
            pManager.AddNumberParameter("半径", "R", "圆弧或圆的半径", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Arc arc = Arc.Unset;
            if (false == DA.GetData(0, ref arc))
                return;

            // --> Set Data
            DA.SetData(0, arc.Center);
            DA.SetData(1, arc.Radius);            
        }

        public override GH_Exposure Exposure
        {
            // Hidden means it is not offered in the toolbar, while existing files still create it.
            get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{AFFF17ED-5975-460b-9883-525AE0677088}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.ArcCenter_24x24;
            }
        }
    }
}
