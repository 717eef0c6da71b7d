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
using System.Linq;

namespace AnalysisComponents
{
    /// <summary>
    /// This is kept only so that files saved with the old ID still load. Upgrade_ClosedComponent
    /// swaps it for Component_Closed.
    /// </summary>
    [Obsolete]
    public class Component_Closed_OBSOLETE : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_Closed_OBSOLETE class.
        /// </summary>
        public Component_Closed_OBSOLETE()
          : base("Closed [OBSOLETE]", "Cls", "This component is OBSOLETE. It has been replaced with a new version.", "曲线", "Analysis")
        {
        }

        /// <summary>
        /// Hide this component. Only allow instantiation from files.
        /// </summary>
        public override GH_Exposure Exposure
        {
            // Hidden keeps the component out of the toolbar, while files can still create it by
            // its GUID.
            get { return GH_Exposure.hidden; }
        }

      

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "Curve to test", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddBooleanParameter("封闭", "C", "The curve close flag", GH_ParamAccess.item);
        }
        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) { return; }
            // An invalid curve leaves the output empty rather than reporting a closed flag for
            // broken geometry.
            if (!crv.IsValid) { return; }

            DA.SetData(0, crv.IsClosed);
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // This ID must match UpgradeFrom in Upgrade_ClosedComponent, or saved files will not
            // be upgraded.
            get { return new Guid("{F2030FA9-DB3F-437e-9B50-5607DB6DAF87}"); }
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
