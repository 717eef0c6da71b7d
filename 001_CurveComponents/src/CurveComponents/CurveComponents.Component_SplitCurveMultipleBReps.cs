using System;
using System.Collections.Generic;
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
    /// Same as the single Brep split, but cuts one curve with every Brep in a list and merges all
    /// the cut parameters.
    /// </summary>
    public class Component_SplitCurveMultipleBReps : GH_TaskCapableComponent<Component_SplitCurveMultipleBReps.SolveResults>
    {
        /// <summary>
        /// Each implementation of GH_Component must provide a public 
        /// constructor without any arguments.
        /// Category represents the Tab in which the component will appear, 
        /// Subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_SplitCurveMultipleBReps()
          : base("用多Brep分割", "Split", "用多个Brep分割曲线", "Intersect", "区域")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddBrepParameter("Brep", "B", "对应切割的Brep", GH_ParamAccess.list);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "分割曲线", GH_ParamAccess.list);
            pManager.AddPointParameter("点", "P", "分割点", GH_ParamAccess.list);
        }
        public class SolveResults
        {
            public Point3d[] Points
            { get; set; }
            public Curve[] Segments
            { get; set; }
        }
        // to be run in parallel
        SolveResults Compute(Curve crv, List<Brep> breps, bool usingTasks)
        {
            // The usingTasks flag is passed through so the helper knows whether it is already
            // inside a worker task.
            double[] divs = Component_ShatterCurve.IntersectCurveBreps(crv, breps, usingTasks);
            Point3d[] pts = new Point3d[divs.Length];
            for (int i = 0; i < divs.Length; i++)
            {
                pts[i] = crv.PointAt(divs[i]);
            }
            // Pieces and points come from the same parameter array, so their orders match.
            Curve[] segments = Component_ShatterCurve.ShatterCurve(crv, divs);

            return new SolveResults() { Points = pts, Segments = segments };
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
                List<Brep> breps = new List<Brep>();

                Task<SolveResults> task = null;
                // A missing curve or an empty Brep list leaves the task null; the null is still
                // queued so iterations stay aligned.
                if (DA.GetData(0, ref crv))
                {
                    if (DA.GetDataList(1, breps))
                    {
                        //Compile Inputs
                        task = Task.Run(() => Compute(crv, breps, true), CancelToken);
                    }
                }
                // One entry per iteration, even when it is null, or the results would shift onto
                // the wrong inputs.
                TaskList.Add(task);
                return;
            }

            //Recall previous results
            SolveResults results;
            if (!GetSolveResults(DA, out results))
            {
                //Collect Inputs
                Curve crv = null;
                List<Brep> breps = new List<Brep>();

                if (!DA.GetData(0, ref crv)) { return; }
                if (!DA.GetDataList(1, breps)) { return; }

                //Compile Inputs
                results = Compute(crv, breps, false);
            }

            //Process results
            if (results != null)
            {
                if (results != null)
                {
                    // Index 1 is points and index 0 is curves, matching the registration order.
                    DA.SetDataList(1, results.Points);
                    DA.SetDataList(0, results.Segments);
                }

            }
        }



        /// <summary>
        /// Provides an Icon for the component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.SplitCurveMultipleBRep_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{5B742537-9BCB-4f06-9613-866DA5BF845E}"); }
        }
        public override GH_Exposure Exposure { get { return GH_Exposure.primary | GH_Exposure.obscure; } }
    }
}
