/*
 * Base for components that create Tekla brep parts from Grasshopper geometry. It adds a geometry
 * tree input ahead of the inputs shared with CreatePartComponent and declares a single brep
 * output. It then hands solving to the inherited SolveInstance overload with a fresh
 * BrepSolverInput.
 */
using System.Windows.Forms;
using Grasshopper.Kernel;
using Tekla.Structures.Model;
using AllaTo.Types;
using AllaTo.MVVM;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Data;
using AllaTo.Tools;
using Tekla.Structures.Model.UI;
using Tekla.Structures.Geometry3d;
using Solid = Tekla.Structures.Model.Solid;

namespace AllaTo.Components
{
    /// <summary>
    /// Abstract, so each concrete brep component derives from it and inherits this parameter layout
    /// and solve path.
    /// </summary>
    public abstract class CreateBrepComponent : CreatePartComponent
    {
        /// <summary>
        /// Initializes a new instance of the CreateBrepComponent class.
        /// </summary>
        public CreateBrepComponent()
          : base(AllaTo.Types.ParamInfos.CreateBrepComponent, AllaTo.Tools.DefaultAttributes.Brep)
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            // The geometry input is registered before the base inputs, which puts it at index 0.
            // Tree access keeps every branch, so a graft or flatten upstream reaches the solver
            // unchanged.
            pManager.AddGeometryParameter(
                 ParamInfos.Geometry.Name,
                 ParamInfos.Geometry.NickName,
                 ParamInfos.Geometry.Description,
                 GH_ParamAccess.tree);
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // Outputs
            base.RegisterModelObjectOutputParam(pManager, AllaTo.Types.ParamInfos.TeklaBrep);
        }

        /// <summary>
        /// Runs once per solution. It checks the geometry input before any Tekla work starts.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {

            GH_Structure<IGH_GeometricGoo> geometricGoos;
            // The tree is read by parameter name, so renaming ParamInfos.Geometry must keep
            // registration and lookup in step.
            if (!DA.GetDataTree(ParamInfos.Geometry.Name, out geometricGoos))
            {
                return;
            }
            // A connected but empty tree, such as one fed nothing upstream, also ends the solve
            // early and leaves the outputs unset.
            if (geometricGoos.DataCount == 0)
            {
                return;
            }
            var input = new BrepSolverInput();
            SolveInstance(DA, input);
        }

    }


}
