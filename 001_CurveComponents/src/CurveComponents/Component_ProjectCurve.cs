/*
 * Projects a curve onto a brep along a direction vector, which defaults to world Z, and outputs
 * the resulting curves as a list. SolveInstance follows the two-pass task pattern. In pre-solve it
 * reads the three inputs and starts Compute on a task; in the second pass it takes that task's
 * curve array or runs Compute synchronously. A null result, from an invalid direction or a failed
 * projection, leaves the output unset.
 */
using System;
using System.Threading.Tasks;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
    // Example: Project curve onto breps in a specified direction.
    public class Component_ProjectCurve : GH_TaskCapableComponent<Curve[]>
    {
        public Component_ProjectCurve() : base("投影", "Project", "投影曲线到Brep上。", "曲线", "Util") { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线",    "C", "要投影的曲线", GH_ParamAccess.item);
            pManager.AddBrepParameter("Brep",  "B", "要投影至其上的Brep", GH_ParamAccess.item);
            pManager.AddVectorParameter("方向", "D", "投影方向", GH_ParamAccess.item, Vector3d.ZAxis);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "已投影的曲线", GH_ParamAccess.list);
        }

        private Curve[] Compute(Curve crv, Brep brep, Vector3d dir)
        {
            Curve[] pcrvs = null;
            // A zero or invalid direction cannot define a projection, so only a warning is raised
            // and null is returned.
            if (dir.IsZero | !dir.IsValid)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "投影向量无效。");
            }
            else
            {
                // One input curve may yield several projected curves, which is why the result is
                // an array.
                pcrvs = Curve.ProjectToBrep(crv, brep, dir, DocumentTolerance());
            }
            return pcrvs;
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            if (InPreSolve)
            {
                Curve crv = null;
                Brep brep = null;
                Vector3d dir = Vector3d.Unset;
                Task<Curve[]> task = null;
                if (DA.GetData(0, ref crv))
                {
                    if (DA.GetData(1, ref brep))
                    {
                        if (DA.GetData(2, ref dir))
                        {
                            task = Task.Run(() => Compute(crv, brep, dir), CancelToken);
                        }
                    }
                }
                // The slot is added even when null, so each iteration keeps its own entry in the
                // task list.
                TaskList.Add(task);
                return;
            }

            // When no task result is available for this iteration, the inputs are read again and
            // Compute runs on the current thread.
            if (!GetSolveResults(DA, out Curve[] pcrvs))
            {
                Curve crv = null;
                Brep brep = null;
                Vector3d dir = Vector3d.Unset;
                if (!DA.GetData(0, ref crv)) { return; }
                if (!DA.GetData(1, ref brep)) { return; }
                if (!DA.GetData(2, ref dir)) { return; }

                pcrvs = Compute(crv, brep, dir);
            }

            if (pcrvs != null)
            {
                DA.SetDataList(0, pcrvs);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary | GH_Exposure.obscure;
        public override Guid ComponentGuid => new Guid("{D7EE52FF-89B8-4d1a-8662-3E0DD391D0AF}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.Project_24x24;
    }
}
