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
    /// Splits an arc or circle into its base plane, radius and angle interval.
    /// </summary>
    public class Component_DeconstructArc : GH_Component
    {
        /// <summary>
        /// required empty constructor.
        /// Category represents the Tab in which the component will appear, 
        /// subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_DeconstructArc()
            : base("解构圆弧", "DArc", "检索圆弧的基准平面，半径和角度区间。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddArcParameter("圆弧", "A", "要结构的圆弧或圆", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPlaneParameter("基准面", "B", "圆弧或圆的基准面", GH_ParamAccess.item);
            pManager.AddNumberParameter("半径", "R", "圆弧或圆的半径", GH_ParamAccess.item);
            pManager.AddIntervalParameter("角度", "A", "圆弧的角度区间(弧度)", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Arc arc = Arc.Unset;
            if (false == DA.GetData(0, ref arc))
                return;

            // --> Set Data
            DA.SetData(0, arc.Plane);
            DA.SetData(1, arc.Radius);
            // The angle interval is in radians and measured from the plane X axis. A full circle
            // gives 0 to 2π.
            DA.SetData(2, arc.AngleDomain);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{23862862-049A-40BE-B558-2418AACBD916}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                // This reuses the icon of the hidden centre component.
                return Resources.ArcCenter_24x24;
            }
        }
    }
}
