/*
 * Gathers a tree of points and three optional lists of axis labels into one grid request. Points
 * are converted branch by branch into Tekla points. They are packed with the labels into a
 * GridSolverInput inside a SolverInputs. The SolverInputs carries two flags: EmptyInputs for a
 * missing point input and BadInputs for points that cannot be used. The component's own inputs are
 * registered before the base inputs, so they come first on the component.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class CreateGridComponent : CreateModelObjectComponent
    {
        public CreateGridComponent() : base(ParamInfos.CreateGridComponent)
        {

        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Tree access combined with Flatten mapping means Grasshopper merges all incoming
            // branches into one before the solve, so the point tree normally arrives as a single
            // branch.
            pManager.AddPointParameter(ParamInfos.Points.Name, ParamInfos.Points.NickName, ParamInfos.Points.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Flatten;

            pManager.AddTextParameter(ParamInfos.GridLabelsX.Name, ParamInfos.GridLabelsX.NickName, ParamInfos.GridLabelsX.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddTextParameter(ParamInfos.GridLabelsY.Name, ParamInfos.GridLabelsY.NickName, ParamInfos.GridLabelsY.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddTextParameter(ParamInfos.GridLabelsZ.Name, ParamInfos.GridLabelsZ.NickName, ParamInfos.GridLabelsZ.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Called last so the points and label inputs sit ahead of whatever inputs the base
            // class adds.
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaGrid);
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInput = new SolverInputs(false, false);
            GH_Structure<GH_Point> ghPoints;
            var ghLabelsX = new List<string>();
            var ghLabelsY = new List<string>();
            var ghLabelsZ = new List<string>();
            // No input feeds this flag, so every grid request gets AddZeroLevel set to true.
            var ghandShouldAddZeroLevel = true;

            // A failed read and a tree with no items are both treated as empty input, and the
            // method still goes on to build the request.
            if (!DA.GetDataTree(ParamInfos.Points.Name, out ghPoints) || ghPoints.DataCount == 0)
            {
                solverInput.EmptyInputs = true;
            }
            // Only the outer list of branches is materialised; each inner sequence is a deferred
            // LINQ projection, so GetTeklaPoint runs again every time a branch is enumerated.
            var pointsCollection = ghPoints.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value))).ToList<IEnumerable<Tekla.Structures.Geometry3d.Point>>();
            if (ghPoints.DataCount > 0)
            {
                // With data present, this catches a case where there are no branches or the first
                // branch is empty.
                if (!pointsCollection.Any() || (!pointsCollection[0].Any()))
                {
                    // A null first item is reported as an error and handled like missing input,
                    // while any other item gives a warning and marks the input as bad.
                    if (ghPoints.First() == null) // check if there is no input
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"{ParamInfos.Points.Name} input is null or invalid.");
                        solverInput.EmptyInputs = true;
                    }
                    else // there is input, but it is not valid
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No points in input");
                        solverInput.BadInputs = true;
                    }
                }
            }

            // Return values are ignored here, so an unconnected label input leaves its list empty
            // rather than flagging anything.
            DA.GetDataList(ParamInfos.GridLabelsX.Name, ghLabelsX);
            DA.GetDataList(ParamInfos.GridLabelsY.Name, ghLabelsY);
            DA.GetDataList(ParamInfos.GridLabelsZ.Name, ghLabelsZ);                

            var gridSolverInput = new GridSolverInput
            {
                PointsCollection = pointsCollection,
                LabelsX = ghLabelsX,
                LabelsY = ghLabelsY,
                LabelsZ = ghLabelsZ,
                AddZeroLevel = ghandShouldAddZeroLevel
            };

            solverInput.Add(gridSolverInput);
            return solverInput;
        }

        /// <summary>
        /// Places the component in the secondary group of its ribbon tab.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.Grid;
    }
}
