/*
 * Converts one geometry per iteration into a faceted brep and stores it as a named shape in the
 * Tekla shape catalog, outputting the name to use; the geometry can first be moved into the local
 * frame of a point or line. Inside the shape catalog lock it looks for catalog shapes with the
 * same fingerprint and deletes the ones it may replace. It then re-points model breps that used
 * deleted names and either inserts the new shape or falls back to an existing one. Shapes inserted
 * during one solution are remembered until the next, where they count as replaceable. The replace
 * toggle and the meshing options come from the menu and are saved with the document.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Catalog;
using AllaTo.Properties;
using AllaTo.Tools;
using Rhino.Geometry;
using System;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Model;
using BrepTS = Tekla.Structures.Model.Brep;
using GH_IO.Serialization;
using System.Collections.Generic;
using AllaTo.Types;
using System.Linq;
using Tekla.Structures.CatalogInternal;

namespace AllaTo.Components
{
    public class CreateShapeComponent : TeklaComponentBase
    {
        /// <summary>
        /// Supplies the meshing settings and menu entries, and persists the meshing options with
        /// the component.
        /// </summary>
        MeshingComponentHelper MeshingHelper;

        /// <summary>
        /// When set, catalog shapes with identical geometry are deleted and replaced rather than
        /// reused; it is saved with the document.
        /// </summary>
        bool _replaceSimilarShapes;
        /// <summary>
        /// Enabled flag for the replace menu item; the code here sets it only in the constructor.
        /// </summary>
        bool _replaceSimilarShapesEnabled;

        /// <summary>
        /// Shapes inserted during the previous solution; a matching shape whose name is here is
        /// replaced even while the toggle is off.
        /// </summary>
        List<ShapeItem> _lastCreatedShapes;
        /// <summary>
        /// Shapes inserted during the current solution, collected over all iterations and moved
        /// into _lastCreatedShapes by AfterSolveInstance.
        /// </summary>
        List<ShapeItem> _nowCreatedShapes;

        public CreateShapeComponent() : base(ParamInfos.CreateShapeComponent)
        {
            MeshingHelper = new MeshingComponentHelper(this);
            _replaceSimilarShapes = false;
            _replaceSimilarShapesEnabled = true;

            _lastCreatedShapes = new List<ShapeItem>();
            _nowCreatedShapes = new List<ShapeItem>();
        }

        protected override void AppendAdditionalComponentMenuItems(System.Windows.Forms.ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);
            MeshingHelper.AppendAdditionalComponentMenuItems(menu);

            Menu_AppendSeparator(menu);

            // The replace toggle comes after the meshing entries and a separator, and shows a tick
            // while replacing is on.
            Menu_AppendItem(menu, ParamInfos.ReplaceSimilarShapes.Name, replaceSimilarShapesMenuItem_Clicked, _replaceSimilarShapesEnabled, _replaceSimilarShapes)
                .ToolTipText = ParamInfos.ReplaceSimilarShapes.Description;
        }

        private void replaceSimilarShapesMenuItem_Clicked(object sender, EventArgs e)
        {
            RecordUndoEvent(ParamInfos.ReplaceSimilarShapes.Name + " Changed");

            _replaceSimilarShapes = !_replaceSimilarShapes;
            // The mode text is appended to the component message right away, before the recompute.
            SetReplaceMessage();

            ExpireSolution(true);
        }

        public override bool Write(GH_IWriter writer)
        {
            writer.SetBoolean(ParamInfos.ReplaceSimilarShapes.Name, _replaceSimilarShapes);
            MeshingHelper.Write(writer);
            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            reader.TryGetBoolean(ParamInfos.ReplaceSimilarShapes.Name, ref _replaceSimilarShapes);
            MeshingHelper.Read(reader);
            return base.Read(reader);
        }

        private void SetReplaceMessage()
        {
            // Adds the mode text as a new line when Message already holds text, or as the only
            // text otherwise.
            Message += (!string.IsNullOrWhiteSpace(Message) ? "\n" : "") + (_replaceSimilarShapes ? "Replace identical" : "Don't replace identical");
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Geometry is required and uses item access, so SolveInstance runs once per geometry,
            // with DA.Iteration counting the runs; the point/line and name inputs are optional.
            pManager.AddGeometryParameter(ParamInfos.ItemGeometry.Name, ParamInfos.ItemGeometry.NickName, ParamInfos.ItemGeometry.Description, GH_ParamAccess.item);
            pManager.AddGeometryParameter(ParamInfos.ItemPointOrLine.Name, ParamInfos.ItemPointOrLine.NickName, ParamInfos.ItemPointOrLine.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.ShapeName.Name, ParamInfos.ShapeName.NickName, ParamInfos.ShapeName.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Shape.Name, ParamInfos.Shape.NickName, ParamInfos.Shape.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Nothing is read or output while there is no Tekla connection.
            if (!IsConnectedToTekla()) return;

            var iter = DA.Iteration;
            IGH_GeometricGoo inputGeometry = null, inputPoints = null;

            // A missing or null geometry ends this iteration with no output.
            if (!DA.GetData(ParamInfos.ItemGeometry.Name, ref inputGeometry) || inputGeometry == null) return;
            DA.GetData(ParamInfos.ItemPointOrLine.Name, ref inputPoints);

            // A null endpoint result leaves the geometry where it is.
            var endpointsFromRhinoInputs = GeometryRhino2Tekla.GetCurveEndpoints(inputPoints);

            if (endpointsFromRhinoInputs != null)
            {
                //Move geometry to right spot
                inputGeometry = inputGeometry.DuplicateGeometry();
                // This builds the same local frame as the item components: Item1 is translated to
                // the origin, then the Item1-to-Item2 direction is rotated onto (1,0,0). For
                // example, a line from (0,0,5) to (0,3,5) moves down by 5, and its +Y direction is
                // turned onto +X.
                var trans = Transform.Translation(-endpointsFromRhinoInputs.Item1.GetRhinoVector());

                if (endpointsFromRhinoInputs.Item2 != null && endpointsFromRhinoInputs.Item2 != endpointsFromRhinoInputs.Item1)
                {
                    var zeroes = new Point3d(0, 0, 0);
                    var targetVector = (endpointsFromRhinoInputs.Item2 - endpointsFromRhinoInputs.Item1).GetRhinoVector();
                    var yVector = new Vector3d(1, 0, 0);

                    trans = Transform.Rotation(targetVector, yVector, zeroes) * trans;
                }

                // Only the duplicate is transformed, so the incoming data stays as it was.
                inputGeometry = inputGeometry.Transform(trans);
            }

            var meshingSettings = MeshingHelper.GetMeshingParameters();
            SetReplaceMessage();

            // Conversion warnings are reported, but only a null brep stops the iteration.
            var brep = GeometryRhino2Tekla.GetFacetedBrep(inputGeometry, out string errorOverride, meshingSettings);

            if (!string.IsNullOrWhiteSpace(errorOverride))
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, errorOverride);

            if (brep is null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to create valid meshes from provided geometry. Try adjusting the meshing with external components.");
                return;
            }

            string profileString = null;
            // Without a usable name, one is built from GetHash of the instance Guid plus the
            // iteration, e.g. "_<hash>_3", which keeps names distinct between iterations of one
            // instance.
            if (!DA.GetData(ParamInfos.ShapeName.Name, ref profileString) || string.IsNullOrWhiteSpace(profileString))
            {
                profileString = "_" + GuidHandler.GetHash(InstanceGuid, 22);
                profileString = profileString + "_" + iter;
            }

            // Spaces become underscores after trimming, e.g. " My shape " becomes "My_shape".
            profileString = profileString.Trim().Replace(' ', '_');

            // Names over 30 characters keep their first 30, so two names that differ only after
            // that point end up the same.
            if (profileString.Length > 30)
            {
                profileString = profileString.Substring(0, 30);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Shape names can be max 30 char, so the shape name was truncated to \"" + profileString + "\". Watch out for duplicates because of this.");
            }

            // The shape uses the Z axis as its up axis and the converted faceted brep as its
            // geometry.
            var profile = new ShapeItem
            {
                Name = profileString,
                ShapeFacetedBrep = brep,
                UpAxis = ShapeUpAxis.Z_Axis
            };

            string editedProfileString = null;

            try
            {
                // The shared lock stops this iteration's catalog lookups, deletions and insert
                // from interleaving with other code that takes Locks.ShapeCatalogLock.
                lock (Locks.ShapeCatalogLock)
                {
                    //We don't know what the ShapeItem.Fingerprint is, but we can generate a fingerprint from the FacetedBrep using Polymesh.
                    //If a ShapeItem already exists with that fingerprint we know it's the same shape, add that Shape to the List instead.
                    List<ShapeItem> existingShapesToEdit = new List<ShapeItem>();
                    // The new profile itself starts the delete list, so a catalog shape already
                    // holding this name is removed, and its model breps re-pointed, before the
                    // insert.
                    existingShapesToEdit.Add(profile);
                    string fingerprint = Polymesh.Fingerprint(profile.ShapeFacetedBrep);

                    // The catalog is only scanned when some shape with this fingerprint exists.
                    if (ShapeHandler.ExistsByFingerprint(fingerprint))
                    {
                        // These are the names of shapes this component inserted in its previous
                        // solution.
                        var tempShapesList = _lastCreatedShapes.Select(s => s.Name).ToList();
                        var shapeEnum = new CatalogHandler().GetShapeItems();

                        while (shapeEnum.MoveNext())
                        {
                            // Entries with the new name are skipped because that name is already
                            // queued for deletion.
                            if (shapeEnum.Current.Name != profile.Name)
                            {
                                // A match on either Fingerprint or GeometryHash counts as the same
                                // geometry.
                                if (shapeEnum.Current.Fingerprint != null && shapeEnum.Current.Fingerprint.Equals(fingerprint) ||
                                    shapeEnum.Current.GeometryHash != null && shapeEnum.Current.GeometryHash.Equals(fingerprint))
                                {
                                    // Matches are queued for deletion when replacing is on, or
                                    // when this component created them in its last solution. For
                                    // example, renaming the output of unchanged geometry replaces
                                    // the old "_<hash>_0" shape even with the toggle off.
                                    if (_replaceSimilarShapes || tempShapesList.Contains(shapeEnum.Current.Name))
                                        existingShapesToEdit.Add(shapeEnum.Current);
                                    else
                                    {
                                        // Otherwise that shape's name becomes the output; if
                                        // several such matches exist, the last one enumerated
                                        // wins.
                                        editedProfileString = shapeEnum.Current.Name;
                                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Can't create the shape \"" + profile.Name + "\", a shape \"" + editedProfileString + "\" "
                                            + "with the same geometry already exists. Outputting that shape instead.\n    To replace existing shapes, "
                                            + "right-click the component and set \"Replace existing shapes that have identical geometry\" to true.");
                                    }
                                }
                            }
                        }
                    }

                    var allBrepsInModel = new List<BrepTS>(); //We don't have to check which shapes these Breps use, since we limit the selection by those shapes, and don't look at the rest.

                    var existingProfilesToEdit = existingShapesToEdit.Select(s => s.Name).ToList();

                    // Model breps using any shape about to be deleted are collected first, so they
                    // can be pointed at the shape that is output afterwards.
                    foreach (BrepTS brepFromModel in new Model().GetModelObjectSelector().GetAllObjectsWithType(ModelObject.ModelObjectEnum.BREP))
                    {
                        // Every model brep whose profile string names a shape in the delete list
                        // is gathered, including breps that use the new name itself.
                        if (existingProfilesToEdit.Contains(brepFromModel.Profile.ProfileString))
                            allBrepsInModel.Add(brepFromModel);
                    }

                    //For some reason we can't just edit existing shapes, because that would change which input point gets attached to which mesh.
                    foreach (var existingShape in existingShapesToEdit)
                    {
                        // Deletion runs even when an existing shape is output instead; then the
                        // shapes deleted here hand their model breps to the shape that is output.
                        existingShape.Delete();
                    }

                    // Only a newly inserted shape is recorded.
                    if (editedProfileString is null)
                    {
                        // InsertUsingNormals adds the shape to the catalog; recording it lets the
                        // next solution replace it.
                        profile.InsertUsingNormals();
                        _nowCreatedShapes.Add(profile);
                    }

                    else
                        profileString = editedProfileString;

                    // Model breps are re-pointed to the shape that is output.
                    foreach (var model in allBrepsInModel)
                    {
                        // Each gathered brep gets the output name and is written back with Modify,
                        // so it points at the shape being output instead of a deleted name.
                        model.Profile.ProfileString = profileString;
                        model.Modify();
                    }
                }

                // Changes are committed once per iteration, after the lock is released.
                ModelInteractor.CommitChanges();
            }
            catch (Exception ex)
            {
                // A failure in the lookup, deletion, insert or modify steps ends the iteration
                // without output.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Error when deleting and inserting ShapeItem: " + ex.Message);
                return;
            }

            // The output is the inserted name, or the existing shape's name when identical
            // geometry was found and not replaced.
            DA.SetData(ParamInfos.Shape.Name, profileString);
        }

        protected override void AfterSolveInstance()
        {
            // This runs after all iterations, so _lastCreatedShapes ends up holding every shape
            // inserted during the whole solution.
            _lastCreatedShapes = _nowCreatedShapes;
            _nowCreatedShapes = new List<ShapeItem>();

            base.AfterSolveInstance();
        }

        public override GH_Exposure Exposure => GH_Exposure.quarternary;

        protected override System.Drawing.Bitmap Icon => Resources.CreateShape;
    }
}
