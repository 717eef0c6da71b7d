/*
 * Collects boundary geometry and bend radii from Grasshopper data trees, converts the boundaries
 * into Tekla contour collections and packs both into one bent-plate solver input for the
 * part-creation pipeline inherited from CreatePartComponent. The two inputs are registered before
 * the base inputs, and the outputs take their tree shape from the boundaries tree. GetSolverInput
 * does not throw on missing or unusable geometry; it records the problem on the returned
 * SolverInputs as EmptyInputs or BadInputs and leaves it to the base class to act on those flags.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    /// <summary>
    /// AllaTo: CreateBentPlateComponent
    /// </summary>
    public class CreateBentPlateComponent : CreatePartComponent
    {
        /// <summary>
        /// AllaTo: CreateBentPlateComponent Constructor
        /// </summary>
        public CreateBentPlateComponent()
            : base(ParamInfos.CreateBentPlateComponent, DefaultAttributes.Plate)
        {
        }

        /// <summary>
        /// AllaTo: CreateBentPlateComponent Enter Code
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Tree access lets each boundary branch become its own contour collection. The input
            // is marked optional so a missing input is flagged as empty rather than failing the
            // solve.
            pManager.AddGeometryParameter(
                ParamInfos.BentPlateBoundaries.Name,
                ParamInfos.BentPlateBoundaries.NickName,
                ParamInfos.BentPlateBoundaries.Description,
                GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Radii are also read as a tree, so each radius branch becomes its own list of
            // numbers.
            pManager.AddNumberParameter(
                ParamInfos.BentPlateRadius.Name,
                ParamInfos.BentPlateRadius.NickName,
                ParamInfos.BentPlateRadius.Description,
                GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            // The base inputs are appended after these two, so the boundary and radius inputs stay
            // first on the component.
            base.RegisterInputParams(pManager);
        }

        /// <summary>
        /// AllaTo: CreateBentPlateComponent Output
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBentPlate);

            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            // Both flags start false, and the checks below set them.
            var solverInputs = new SolverInputs(false, false);

            // Boundaries parameter
            GH_Structure<IGH_GeometricGoo> boundaries;
            // Missing or empty boundaries only raise the EmptyInputs flag. Execution continues, so
            // the contour and radius steps below still run on the same tree.
            if (!DA.GetDataTree(ParamInfos.BentPlateBoundaries.Name, out boundaries) || boundaries.DataCount == 0)
            {
                solverInputs.EmptyInputs = true;
            }

            // Radius parameter
            DA.GetDataTree(ParamInfos.BentPlateRadius.Name, out GH_Structure<GH_Number> radiusTree);

            var allowSecondaryLevel = true;
            // This allows graft or flatten on the component from the context menu, but only for boundary input. 
            SetOutputStructure(boundaries, allowSecondaryLevel);

            // Get contours
            IList<IList<Contour>> contourCollections = null;
            List<IList<double>> radiusCollections = null;

            // The result is a list of contour collections; only the first collection is checked
            // below.
            contourCollections = GeometryRhino2Tekla.GetContours(boundaries, true, false, 99);

            #region Report null or invalid inputs if at least input is not supplied at boundaries

            // This check runs only when some boundary data arrived. It trips when no collection
            // comes back or the first one has fewer than two contours; for example, a single
            // surface yields one contour and triggers the warning.
            if (boundaries.DataCount > 0 &&
                (!contourCollections.Any() || contourCollections[0].Count < 2))
            {
                //Catch the null/invalid inputs on first contour location
                if (boundaries.First() == null)
                { 
                    // A null first item counts as absent input (remark plus EmptyInputs); real but
                    // insufficient geometry gets a warning plus BadInputs instead.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, ParamInfos.BentPlateBoundaries.Name + " input is null or invalid.");
                    solverInputs.EmptyInputs = true;
                }
                else
                {
                    AddRuntimeMessage(
                        GH_RuntimeMessageLevel.Warning,
                        $"Unable to extract enough contours from supplied boundaries. To create a Bent Plate, you need at least two contours/surfaces as a list input.");
                    solverInputs.BadInputs = true;
                }
            }

            #endregion

            // Each radius branch is flattened to a plain list of doubles, kept in branch order.
            radiusCollections = new List<IList<double>>();
            foreach (var l in radiusTree.Branches)
            {
                var rl = l.Select((r) => r.Value).ToList();
                radiusCollections.Add(rl);
            }

            var condition = new BentPlateSolverInput()
            {
                ContourCollections = contourCollections,
                RadiusCollections = radiusCollections
            };
            // Shared part attributes are read from the inputs onto the condition before it is
            // added, so the solver receives them together with the geometry.
            this.SetPartSolverInputAttributes(DA, condition);
            solverInputs.Add(condition);

            return solverInputs;
        }

        /// <summary>
        /// AllaTo: Exposure specifies the location where the component will be visible.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.primary;

        /// <summary>
        /// AllaTo: Icon specifies the icon that contains 24x24 pix.
        /// </summary>
        protected override Bitmap Icon => Properties.Resources.BentePlateFaces;
    }
}
