using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Collections;
using Rhino.Geometry.Collections;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Linq;

namespace CurveComponents
{
    /// <summary>
    /// Cuts one curve with one Brep and returns the pieces plus the cut points; runs in two passes,
    /// a pre-solve that queues a task per iteration and a solve that collects its result.
    /// </summary>
    public class Component_SplitCurveBRep : GH_TaskCapableComponent<Component_SplitCurveBRep.SolveResults>
    {
        /// <summary>
        /// Each implementation of GH_Component must provide a public 
        /// constructor without any arguments.
        /// Category represents the Tab in which the component will appear, 
        /// Subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_SplitCurveBRep()
          : base("用Brep分割", "Split", "用Brep分割曲线", "Intersect", "区域")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要分割的曲线", GH_ParamAccess.item);
            pManager.AddBrepParameter("Brep", "B", "分割用的Brep", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "分割曲线", GH_ParamAccess.list);
            pManager.AddPointParameter("点", "P", "分割点", GH_ParamAccess.list);
        }

        // to be run in parallel
        SolveResults Compute(Curve crv, Brep brp)
        {
            // Parameters come back from the shared helper; the pieces and the points are both
            // derived from this one array, so they stay consistent.
            double[] divs = Component_ShatterCurve.IntersectCurveBrep(crv, brp);
            Point3d[] pts = new Point3d[divs.Length];
            for (int i = 0; i < divs.Length; i++)
            {
                pts[i] = crv.PointAt(divs[i]);
            }
            // The shattered segments follow the order of divs, which also orders the point output.
            Curve[] segments = Component_ShatterCurve.ShatterCurve(crv, divs);

            return new SolveResults() { Segments = segments, Points = pts };
        }
        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            if (InPreSolve)
            {
                //Collect Inputs
                Curve crv = null;
                Brep brp = null;

                Task<SolveResults> task = null;
                // If either input is missing the task stays null, but null is still added so the
                // task list keeps one entry per iteration and later results line up with the right
                // inputs.
                if (DA.GetData(0, ref crv))
                {
                    if (DA.GetData(1, ref brp))
                    {
                        //Compile Inputs
                        task = Task.Run(() => Compute(crv, brp), CancelToken);
                    }
                }
                // Adding a null task is deliberate; skipping the add would shift every later
                // iteration's result onto the wrong data.
                TaskList.Add(task);
                return;
            }

            //Recall previous results
            SolveResults results;
            // Falls back to computing inline when no task result exists, for example when the
            // component is not running in parallel mode.
            if (!GetSolveResults(DA, out results))
            {
                //Collect Inputs
                Curve crv = null;
                Brep brp = null;

                if (!DA.GetData(0, ref crv)) { return; }
                if (!DA.GetData(1, ref brp)) { return; }

                //Compile Inputs
                results = Compute(crv, brp);
            }

            //Process results
            if (results != null)
            {
                if (results != null)
                {
                    // Output indices follow the registration order: 0 is the curve pieces, 1 is
                    // the cut points.
                    DA.SetDataList(1, results.Points);
                    DA.SetDataList(0, results.Segments);
                }
            }
        }

        public class SolveResults
        {
            public Point3d[] Points
            { get; set; }
            public Curve[] Segments
            { get; set; }
        }

        /// <summary>
        /// Provides an Icon for the component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.SplitCurveBRep_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // Saved definitions find the component by this ID, so changing it breaks existing
            // files.
            get { return new Guid("{4BDC2EB0-24ED-4c90-A27B-A32DB069EAEF}"); }
        }

        public override GH_Exposure Exposure { get { return GH_Exposure.primary | GH_Exposure.obscure; } }
    }
}
