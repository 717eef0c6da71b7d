/*
 * Shared base for components that turn Rhino geometry into Tekla items. It reads a geometry tree
 * and an optional point-or-line tree, and moves each geometry into a local frame set by its
 * endpoints. It then meshes the geometry into faceted breps and hands the breps, the endpoints and
 * generated shape names to the part-creation base as one BrepSolverInput. Meshing options and the
 * show-internal-lines toggle live on the component, are offered in the context menu and are saved
 * with the document. When IsBaking is set, the shapes named after the instance are deleted and a
 * fresh Guid names the new ones.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using static AllaTo.Tools.ModelInteractor;
using static AllaTo.Tools.Locks;
using AllaTo.Types;
using AllaTo.Tools;
using AllaTo.Properties;
using System.Windows.Forms;

using GH_IO.Serialization;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Point = Tekla.Structures.Geometry3d.Point;
using Tekla.Structures.Catalogs;
using System.Collections.Concurrent;

namespace AllaTo.Components
{
    public abstract class CreateItemBaseComponent : CreatePartComponent
    {
        /// <summary>
        /// State of the show-internal-lines menu toggle; Write saves it, Read restores it, and it
        /// reaches the solver as AllEdgesVisible.
        /// </summary>
        bool _showInternalLines;
        /// <summary>
        /// Enabled flag for that menu item; the code here sets it only in the constructor.
        /// </summary>
        bool _showInternalLinesEnabled;

        public override bool ShowDeformingAttributesInput => true;
        /// <summary>
        /// Holds the meshing options: it adds its own menu items, is written and read with the
        /// component, and supplies the parameters used for meshing in GetSolverInput.
        /// </summary>
        MeshingComponentHelper MeshingHelper;

        //Default attributes set in the parent constructor used in UI.

        public CreateItemBaseComponent(GH_InstanceDescription info, PartAttributes defaultAttributes) : base(info, defaultAttributes)
        {
            _showInternalLines = false;
            _showInternalLinesEnabled = true; //enabled at the start.
            MeshingHelper = new MeshingComponentHelper(this);
        }

        /// <summary>
        /// Use this method to append any additional menu items.
        /// Always call the base method first, then use this...
        /// <see cref="GH_Component.AppendAdditionalComponentMenuItems(ToolStripDropDown)"/>
        /// </summary>
        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);
            // Menu_AppendItem takes the enabled and checked flags, so the item shows a tick while
            // internal lines are on.
            Menu_AppendItem(menu, ParamInfos.ShowInternalLines.Name, ShowInternalLinesMenuItem_Clicked, _showInternalLinesEnabled, _showInternalLines)
                .ToolTipText = ParamInfos.ShowInternalLines.Description;

            // The meshing entries follow the show-internal-lines item, below a separator.
            Menu_AppendSeparator(menu);
            MeshingHelper.AppendAdditionalComponentMenuItems(menu);
        }

        private void ShowInternalLinesMenuItem_Clicked(object sender, EventArgs e)
        {
            // Recording the undo event before the flip lets undo restore the previous toggle
            // state.
            RecordUndoEvent(ParamInfos.ShowInternalLines.Name + " Changed");

            _showInternalLines = !_showInternalLines;
            // Recomputing rebuilds the solver input, so the new AllEdgesVisible value reaches the
            // items.
            ExpireSolution(true);
        }

        protected override void DoBeforeBaking()
        {
            //Trigger recalc when baking this object.
            ExpireSolution(true);
            base.DoBeforeBaking();
        }

        public override bool Write(GH_IWriter writer)
        {
            writer.SetBoolean(ParamInfos.ShowInternalLines.Name, _showInternalLines);
            MeshingHelper.Write(writer);
            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            // TryGetBoolean leaves the field at its default false when the key is absent, so files
            // saved without it still load.
            reader.TryGetBoolean(ParamInfos.ShowInternalLines.Name, ref _showInternalLines);
            MeshingHelper.Read(reader);
            return base.Read(reader);
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Both geometry inputs use tree access, so GetSolverInput sees every item at once.
            // Both are optional, so the component can run with neither connected, in which case
            // EmptyInputs is flagged.
            pManager.AddGeometryParameter(ParamInfos.ItemGeometry.Name, ParamInfos.ItemGeometry.NickName, ParamInfos.ItemGeometry.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddGeometryParameter(ParamInfos.ItemPointOrLine.Name, ParamInfos.ItemPointOrLine.NickName, ParamInfos.ItemPointOrLine.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            // The item inputs are registered before the base's inputs, so they come first on the
            // component.
            base.RegisterInputParams(pManager);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // The item output goes first, ahead of the outputs the base adds.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaItem);

            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            //Set these so base call won't overwrite our list with the raw inputs.
            var solverInput = new SolverInputs(false, false);

            GH_Structure<IGH_GeometricGoo> inputGeometry;
            DA.GetDataTree(ParamInfos.ItemGeometry.Name, out inputGeometry);

            GH_Structure<IGH_GeometricGoo> inputLines;
            DA.GetDataTree(ParamInfos.ItemPointOrLine.Name, out inputLines);

            // With neither tree holding data the input is flagged empty but is still built and
            // returned, with null breps and null profile names.
            if (inputGeometry.DataCount == 0 && inputLines.DataCount == 0)
                solverInput.EmptyInputs = true;

            //Set the output structure depending on the mesh input. Path mapper doesn't work well with this
            if (inputGeometry.DataCount != 0)
                SetOutputStructure(inputGeometry);
            else
                SetOutputStructure(inputLines);

            List<FacetedBrep> breps = null;
            List<string> idStrings = null;

            // Endpoints come from the flattened point-or-line tree, so they pair with geometry by
            // flat index, not by tree path.
            var endpoints = GeometryRhino2Tekla.GetCurveEndpoints(inputLines.FlattenData());

            if (inputGeometry.DataCount != 0)
            {
                var inputGeometryList = inputGeometry.FlattenData();

                // Without any endpoints the geometry is meshed where it lies.
                if (endpoints.Any())
                {
                    inputGeometryList = inputGeometryList.Select(g => g.DuplicateGeometry()).ToList();

                    for (int i = 0; i < inputGeometryList.Count; i++)
                    {
                        var geometry = inputGeometryList[i];
                        var points = endpoints.ElementAtOrLast(i);

                        // The first step translates so the pair's first point lands on the origin;
                        // e.g. Item1 (10,0,0) shifts the geometry by (-10,0,0).
                        var trans = Transform.Translation(-points.Item1.GetRhinoVector());

                        // A rotation is added only when a second point exists and differs from the
                        // first; otherwise the transform is just the translation.
                        if (points.Item2 != null && points.Item2 != points.Item1)
                        {
                            var zeroes = new Point3d(0, 0, 0);
                            var targetVector = (points.Item2 - points.Item1).GetRhinoVector();
                            var yVector = new Vector3d(1, 0, 0);

                            // Rotation turns the Item1-to-Item2 direction onto (1,0,0) about the
                            // origin, and multiplying on the left applies it after the
                            // translation. Example: Item1 (10,0,0) and Item2 (10,5,0) give
                            // direction (0,5,0), which is turned onto +X, so the line runs from
                            // the origin along X.
                            trans = Transform.Rotation(targetVector, yVector, zeroes) * trans;
                        }

                        // The transformed duplicate takes the item's place; the original input is
                        // left unchanged.
                        inputGeometryList[i] = geometry.Transform(trans);
                    }
                }

                // Meshing settings are read once per solve and applied to every geometry.
                var meshing = MeshingHelper.GetMeshingParameters();

                // Items that fail to convert come back null and are dropped, so breps can hold
                // fewer items than the input; the count check below reports that.
                breps = GeometryRhino2Tekla.GetFacetedBreps(inputGeometryList, out var errors, meshing).Where(b => b is not null).ToList();

                foreach (var error in errors.Where(w => !string.IsNullOrWhiteSpace(w)))
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, error);

                if (breps.Count != inputGeometry.DataCount)
                {
                    if (!breps.Any())
                    {
                        // With no brep produced, a null first item is treated as empty input and
                        // the solve continues. Otherwise the geometry was present but could not be
                        // meshed, and the method stops with an error and a null result.
                        if (inputGeometry.First() is null)
                        {
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ParamInfos.ItemGeometry.Name + " input is null or invalid.");
                            solverInput.EmptyInputs = true;
                        }

                        else
                        {
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to create valid meshes from provided geometry. Try adjusting the meshing with external components.");
                            solverInput.BadInputs = true;
                            return null;
                        }
                    }
                    else
                    {
                        // A partial failure only warns; the remaining breps are still used.
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Not all provided geometry could be converted to valid meshes.");
                    }
                }

                idStrings = new List<string>();

                //Generate ids for geometries
                string guid = GuidHandler.Encode(InstanceGuid);
                // Names are "_" + encoded instance Guid + "_" + index over the surviving breps,
                // e.g. "_<guid>_0", "_<guid>_1". They stay the same across solves of one instance,
                // so later solves reuse the same shape names.
                idStrings = breps.Select((b, i) => "_" + guid + "_" + i).ToList();

                if (IsBaking)
                {
                    //Object id will be replaced with a new one after baking, but we wish to clean up the generated shapes before it happens.
                    foreach (string s in idStrings)
                        new ShapeItem { Name = s }.Delete();

                    //Bake with a new id after that.
                    string bakedGuid = GuidHandler.Encode(Guid.NewGuid());
                    // Each bake draws its own Guid, so baked shape names differ from the
                    // instance-derived ones and from those of any earlier bake.
                    idStrings = breps.Select((b, i) => "_" + bakedGuid + "_" + i).ToList();
                }
            }

            // Profiles holds the shape name for the brep at the same index. Breps and Profiles
            // stay null when no geometry was given, while the endpoints are always passed.
            var breplist = new BrepSolverInput
            {
                Breps = breps,
                EndpointsCollection = endpoints,
                Profiles = idStrings,
                AllEdgesVisible = _showInternalLines
            };

            // Part attributes from the base inputs are set on the brep input before it is added.
            SetPartSolverInputAttributes(DA, breplist);
            solverInput.Add(breplist);
            return solverInput;
        }
    }
}
