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
    /// Outputs the curve's first and last points. For a closed curve both are the same point.
    /// </summary>
    public class Component_EndPoints : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_EndPoints()
          : base("端点", "End", "提取曲线的端点。", "曲线", "Analysis")
        {
        }

       

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("始端", "S", "曲线起始点", GH_ParamAccess.item);
            pManager.AddPointParameter("末端", "E", "曲线末尾点", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) { return; }

            // These are the points at the domain start and end, so reversing the curve swaps the
            // two outputs.
            DA.SetData(0, crv.PointAtStart);
            DA.SetData(1, crv.PointAtEnd);
        }

        public override GH_Exposure Exposure
        {
            // Primary puts the component in the first section of its panel, unlike the obscure
            // ones beside it.
            get { return GH_Exposure.primary; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{11BBD48B-BB0A-4f1b-8167-FA297590390D}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.CurveEnds_24x24;
            }
        }
    }
}
