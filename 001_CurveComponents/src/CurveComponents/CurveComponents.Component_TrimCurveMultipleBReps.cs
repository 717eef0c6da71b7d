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
    /// Splits a curve at several Breps and sorts each piece into inside any Brep or outside all of
    /// them.
    /// </summary>
    public class Component_TrimCurveMultipleBReps : GH_TaskCapableComponent<Component_TrimCurveMultipleBReps.SolveResults>
    {
        /// <summary>
        /// Each implementation of GH_Component must provide a public 
        /// constructor without any arguments.
        /// Category represents the Tab in which the component will appear, 
        /// Subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_TrimCurveMultipleBReps()
          : base("用多Breps切割", "Trim", "用多个Breps切割曲线", "Intersect", "区域")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddBrepParameter("Brep", "B", "对应切割的多个Breps", GH_ParamAccess.list);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("内部", "Ci", "切割用Breps内的分割曲线", GH_ParamAccess.list);
            pManager.AddCurveParameter("外部", "Co", "切割用Breps外的分割曲线", GH_ParamAccess.list);
        }

        public class SolveResults
        {
            public List<Curve> Interior
            { get; set; }
            public List<Rhino.Geometry.Curve> Exterior
            { get; set; }
            /// <summary>
            /// Three states: true means no cuts and the whole curve lies inside; false means no
            /// cuts and it lies outside; null means there were cuts and both lists are filled.
            /// </summary>
            public bool? NoIntersectionsAndInbrep
            { get; set; }
        }

        // to be run in parallel
        SolveResults Compute(Curve crv, List<Brep> breps, bool usingTasks)
        {
            // The warning is raised once; the loop stops at the first open Brep found.
            foreach (Brep brp in breps)
            {
                if (!brp.IsSolid)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "仅封闭breps能被使用。");
                    break;
                }
            }
            
            SolveResults results = new SolveResults();

            // Parameters from all Breps are merged into one array before shattering.
            double[] param = Component_ShatterCurve.IntersectCurveBreps(crv, breps, usingTasks);


            //CASE: NO INTERSECTIONS
            if (param.Length == 0)
            {

                // With no cuts the curve is tested once as a whole, so the result is a single
                // curve in one list and null in the other.
                if (Component_ShatterCurve.IsSegmentInBrep(crv, breps))
                {
                    results.NoIntersectionsAndInbrep = true;
                    results.Interior = new List<Curve>() { crv };
                    // The unused list is null rather than empty, so the solve step must check
                    // NoIntersectionsAndInbrep before reading either list.
                    results.Exterior = null;

                }
                else
                {
                    results.NoIntersectionsAndInbrep = false;
                    results.Interior = null;
                    results.Exterior = new List<Curve>() { crv };
                }
                return results;
            }

            //CASE: WITH INTERSECTIONS
            results.NoIntersectionsAndInbrep = null;
            Curve[] segs = Component_ShatterCurve.ShatterCurve(crv, param);
            
            List<Curve> ci = new List<Curve>();
            List<Curve> co = new List<Curve>();
            foreach (Curve seg in segs)
            {
                if (Component_ShatterCurve.IsSegmentInBrep(seg, breps))
                    ci.Add(seg);
                else
                    co.Add(seg);
            }
            results.Interior = ci;
            results.Exterior = co;
            return results;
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
                if (DA.GetData(0, ref crv))
                {
                    if (DA.GetDataList(1, breps))
                    {
                        //Compile Inputs
                        task = Task.Run(() => Compute(crv, breps,true), CancelToken);
                    }
                }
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
                results = Compute(crv, breps,false);
            }

            //Process results
            if (results != null)
            {
                //CASE: NO INTERSECTIONS
                if (results.NoIntersectionsAndInbrep != null)
                {
                    // The cast is valid only because the null case was ruled out just above.
                    if ((bool)results.NoIntersectionsAndInbrep)
                    {
                        DA.SetDataList(0, results.Interior.ToArray());
                        // Sets null on the side that has no result; only the filled list is
                        // dereferenced.
                        DA.SetDataList(1, null);
                        
                    }
                    else{
                        //RESULT IS NOT IN BREPS
                        DA.SetDataList(0, null);
                        DA.SetDataList(1, results.Exterior.ToArray());
                    }

                }
                //CASE: WITH INTERSECTIONS
                else
                {
                    // In the intersecting case both lists exist, possibly empty.
                    DA.SetDataList(0, results.Interior);
                    DA.SetDataList(1, results.Exterior);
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
                return Properties.Resources.TrimCurveMultipleBRep_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{916E7EBC-524C-47ce-8936-E50A09A7B43C}"); }
        }
    }
}
