/*
 * Pulls a curve onto a surface and outputs a single curve. The surface arrives as a brep, and only
 * its first face is used as the target. Compute reduces the pieces returned by the pull to one
 * curve. SolveInstance uses the two-pass task pattern: it queues Compute in pre-solve, then reads
 * the task's result or computes synchronously.
 */
using System;
using System.Threading.Tasks;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
    // Example: Pull curve onto brep
    public class Component_PullCurve : GH_TaskCapableComponent<Curve>
    {
        public Component_PullCurve() : base("拉回曲线", "Pull", "将曲线拉回到曲面上。", "曲线", "Util") { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要拉回的曲线", GH_ParamAccess.item);
            pManager.AddSurfaceParameter("曲面", "S", "拉回所至之曲线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "已拉回至曲面之曲线", GH_ParamAccess.item);
        }

        private Curve Compute(Curve curve, Brep brep)
        {
            // Only Faces[0] is pulled onto, so a multi-face brep contributes just its first face.
            Curve[] pcrvs = Curve.PullToBrepFace(curve, brep.Faces[0], DocumentTolerance());
            if (pcrvs == null)
                return null;

            if (pcrvs.Length == 0)
                return null;

            // A single piece needs no joining and is returned as is.
            if (pcrvs.Length == 1)
                return pcrvs[0];

            // Several pieces are joined with twice the document tolerance to bridge small gaps. If
            // joining fails or gives nothing, the first raw piece is returned. If it gives several
            // curves, only the first is output; e.g. pieces A and B meeting within 2×tolerance
            // become one curve, otherwise only A is output.
            Curve[] jcrvs = Curve.JoinCurves(pcrvs, DocumentTolerance() * 2.0);
            if (jcrvs == null)
                return pcrvs[0];

            if (jcrvs.Length == 0)
                return pcrvs[0];

            return jcrvs[0];
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            if (InPreSolve)
            {
                Curve curve = null;
                Brep brep = null;
                Task<Curve> task = null;
                if (DA.GetData(0, ref curve))
                {
                    if (DA.GetData(1, ref brep))
                    {
                        task = Task.Run(() => Compute(curve, brep), CancelToken);
                    }
                }
                // A slot is added on every iteration, null when an input is missing, so results
                // stay matched to their iterations.
                TaskList.Add(task);
                return;
            }

            if (!GetSolveResults(DA, out Curve crv))
            {
                Curve curve = null;
                Brep brep = null;
                if (!DA.GetData(0, ref curve)) { return; }
                if (!DA.GetData(1, ref brep)) { return; }

                crv = Compute(curve, brep);
            }

            if (crv != null)
            {
                DA.SetData(0, crv);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary | GH_Exposure.obscure;
        public override Guid ComponentGuid => new Guid("{6B5812F5-BB36-4d74-97FC-5A1F2F77452D}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.PullCurve_24x24;
    }
}
