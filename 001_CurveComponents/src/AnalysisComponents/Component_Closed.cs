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
    /// Replaces Component_Closed_OBSOLETE and adds the periodic output.
    /// </summary>
    public class Component_Closed : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_Closed()
          : base("封闭", "Cls", "测试曲线的封闭性与周期性。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddBooleanParameter("封闭", "C", "True为曲线是封闭的或周期的", GH_ParamAccess.item);
            pManager.AddBooleanParameter("周期性", "P", "True为曲线是周期的", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) { return; }

            // Unlike the older version, an invalid curve is not filtered out here. It still gets
            // flags.
            DA.SetData(0, crv.IsClosed);
            DA.SetData(1, crv.IsPeriodic);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // This ID must match UpgradeTo in Upgrade_ClosedComponent.
            get { return new Guid("{323F3245-AF49-4489-8677-7A2C73664077}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.CurveClosed_24x24;
            }
        }
    }
}
