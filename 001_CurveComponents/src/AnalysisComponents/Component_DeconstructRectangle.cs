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
    /// Splits a rectangle into its base plane and the size intervals along the plane's X and Y
    /// axes.
    /// </summary>
    public class Component_DeconstructRectangle : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_DeconstructRectangle()
          : base("解构矩形", "DRec", "检索矩形的基准面和边区间。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddRectangleParameter("矩形", "R", "要解构的矩形", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPlaneParameter("基准面", "B", "矩形的基准面", GH_ParamAccess.item);
            pManager.AddIntervalParameter("X区间", "X", "沿基准面X轴的尺寸区间", GH_ParamAccess.item);
            pManager.AddIntervalParameter("Y区间", "Y", "沿基准面Y轴的尺寸区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Rectangle3d rec = Rectangle3d.Unset;
            if (false == DA.GetData(0, ref rec))
                return;

            // --> Set Data
            DA.SetData(0, rec.Plane);
            // The intervals are measured from the plane origin, so they need not start at zero. An
            // interval of −2 to 3 means a side of length 5 that starts 2 units behind the origin.
            DA.SetData(1, rec.X);
            DA.SetData(2, rec.Y);
        }

        public override GH_Exposure Exposure
        {
            // Obscure lets the component be found by search while keeping it in a lower-priority
            // spot on the panel.
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{E5C33A79-53D5-4F2B-9A97-D3D45C780EDC}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.DecomposeRectangle_24x24;
            }
        }
    }
}
