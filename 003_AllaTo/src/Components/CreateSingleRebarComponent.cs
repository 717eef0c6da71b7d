/*
 * Component that creates single rebars. It reads a father part, shape geometry and the inherited
 * attribute inputs, and turns the geometry into polygons of at most MaxControlPointCount points.
 * It returns a SolverInputs holding one SingleRebarSolverInput. Empty or invalid shape input is
 * flagged in the result. When the geometry is present but yields no polygons, it returns null
 * instead.
 */
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using Tekla.Structures.Model;
using Rhino.Geometry;


namespace AllaTo.Components
{
    /// <summary>
    /// SingleRebar component.
    /// </summary>
    public class CreateSingleRebarComponent : CreateReinforcementComponent
    {
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public CreateSingleRebarComponent()
            : base(ParamInfos.CreateSingleRebarComponent, DefaultAttributes.SingleBar)
        {
            // Shows the control-point limit option; its value caps the polygons built in
            // GetSolverInput.
            MaxControlPointCountVisible = true;
        }
        #endregion


        #region RegisterInputParams
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Input order: father part, shape geometry, then the rebar, hook and cover attributes
            // from the base class.
            RegisterFatherInputParam(pManager);
            pManager.AddGeometryParameter(ParamInfos.SingleBarShapePolygon.Name, ParamInfos.SingleBarShapePolygon.NickName, ParamInfos.SingleBarShapePolygon.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }
        #endregion

        #region SolutionRegisterOutputParams
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaSingleRebar);
            base.RegisterOutputParams(pManager);
        }
        #endregion

        #region GetSolverInput
        /// <summary>
        /// Get the solver input.
        /// </summary>
        /// <param name="DA"></param>
        /// <returns></returns>
        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            // Both flags start false and are set below only for empty input.
            var result = new SolverInputs(false, false);
            var ghBaseObjects = new List<IGH_GeometricGoo>();
            // Missing geometry only flags the inputs as empty. Execution carries on, and a solver
            // input with an empty polygon list is still built.
            if (!DA.GetDataList(ParamInfos.SingleBarShapePolygon.Name, ghBaseObjects) || !ghBaseObjects.Any())
            {
                result.EmptyInputs = true;
            }
            var baseObjects = ghBaseObjects.GetPolygons(false, MaxControlPointCount, true);

            // Geometry was supplied but produced no polygons. A null first item counts as empty
            // input with a warning. Anything else is an error and no solver input is returned.
            if (ghBaseObjects.Any() && !baseObjects.Any())
            {
                if (ghBaseObjects.First() == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ParamInfos.SingleBarShapePolygon.Name + " input is null or invalid.");
                    result.EmptyInputs = true;
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to extract enough boundary points from supplied geometry.");
                    result.BadInputs = true;
                    return null;
                }
            }

            IReinforcementSolverInput solverInput = new SingleRebarSolverInput() { Polygons = baseObjects };

            // The result of this call is not checked, so the solver input is added even when no
            // father part was given.
            SetReinforcementSolverInputAttributes(DA, solverInput);
            result.Add(solverInput);

            return result;
        }
        #endregion

        #region Properties
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Resources.Reinforcement; }
        }
        #endregion Properties
    }
}
