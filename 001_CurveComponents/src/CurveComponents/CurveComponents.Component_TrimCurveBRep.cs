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
    /// Splits a curve at one Brep and sorts each piece by whether it lies inside that Brep.
    /// </summary>
    public class Component_TrimCurveBRep : GH_TaskCapableComponent<Component_TrimCurveBRep.SolveResults>
    {
        /// <summary>
        /// Each implementation of GH_Component must provide a public 
        /// constructor without any arguments.
        /// Category represents the Tab in which the component will appear, 
        /// Subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_TrimCurveBRep()
          : base("用Brep切割", "Trim", "用Brep切割曲线", "Intersect", "区域")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddBrepParameter("Brep", "B", "对应切割的Brep", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("内部", "Ci", "Brep内的分割曲线", GH_ParamAccess.list);
            pManager.AddCurveParameter("外部", "Co", "Brep外的分割曲线", GH_ParamAccess.list);
        }

        public class SolveResults
        {
            public List<Curve> Interior
            { get; set; }
            public List<Curve> Exterior
            { get; set; }
        }

        SolveResults Compute(Curve crv, Brep brp)
        {
            // Only warns for an open Brep; the inside test still runs, so its results on open
            // Breps may not mean much.
            if (!brp.IsSolid)
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线应仅被一个封闭Brep切割。");

            double[] param = Component_ShatterCurve.IntersectCurveBrep(crv, brp);
            Curve[] segs = Component_ShatterCurve.ShatterCurve(crv, param);

            // With no intersections the whole curve becomes the single segment to classify, so it
            // still ends up in exactly one output.
            if (segs.Length == 0)
                segs = new Curve[] { crv };

            List<Curve> ci = new List<Curve>();
            List<Curve> co = new List<Curve>();
            foreach (Curve seg in segs)
            {
                // Each piece goes to exactly one list, so every segment appears once across Ci and
                // Co.
                if (Component_ShatterCurve.IsSegmentInBrep(seg, brp))
                    ci.Add(seg);
                else
                    co.Add(seg);
            }

            return new SolveResults() { Interior = ci, Exterior = co };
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
                if (DA.GetData(0, ref crv))
                {
                    if (DA.GetData(1, ref brp))
                    {
                        //Compile Inputs
                        task = Task.Run(() => Compute(crv, brp), CancelToken);
                    }
                }
                // A null task is still queued to keep iterations aligned with their results.
                TaskList.Add(task);
                return;
            }

            //Recall previous results
            SolveResults results;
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
                    // Index 0 is the inside pieces and index 1 is the outside pieces.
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
                return Properties.Resources.TrimCurveBRep_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{3EBA04BC-00E8-416d-B58F-A3DC8B3E22E2}"); }
        }
    }
}
