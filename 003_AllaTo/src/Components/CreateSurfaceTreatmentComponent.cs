/*
 * Turns Grasshopper parts, boundary geometry and direction curves into a single
 * SurfaceTreatmentSolverInput for creating Tekla surface treatments. Boundaries are converted
 * branch by branch into contours. The parts are then repeated so that each contour has its part at
 * the same index. Name, type, thickness, color and UDA lists are passed on as separate lists, and
 * enum values that cannot be converted become FINISH_1 or COL0. Missing parts or boundaries mark
 * the input as empty, while UDA text that fails to parse or geometry that yields no contour marks
 * it as bad.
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
using Rhino.Geometry;
using TModel = Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class CreateSurfaceTreatmentComponent : CreateModelObjectComponent
    {
        #region Constructor

        public CreateSurfaceTreatmentComponent()
            : base(ParamInfos.CreateSurfaceTreatmentComponent)
        {
            this.DeleteOnInputModifications = true;
            this.DeleteOnInputModificationsVisible = true;
        }
        #endregion

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.TeklaPart, GH_ParamAccess.tree, typeof(TModel.Part)));
            // Boundaries are a tree because each branch is paired with one part by index in
            // GetSolverInput.
            pManager.AddGeometryParameter(ParamInfos.Boundary.Name, ParamInfos.Boundary.NickName, ParamInfos.Boundary.Description, GH_ParamAccess.tree);
            pManager.AddGeometryParameter(ParamInfos.SurfaceDirection.Name, ParamInfos.SurfaceDirection.NickName, ParamInfos.SurfaceDirection.Description, GH_ParamAccess.tree);

            // Name, type, thickness and color have defaults, so they still yield a value when
            // nothing is connected.
            pManager.AddTextParameter(ParamInfos.Name.Name, ParamInfos.Name.NickName, ParamInfos.Name.Description, GH_ParamAccess.item, "SURFACING");
            pManager.AddParameter(new EnumParam<TModel.SurfaceTreatment.SurfaceTypeEnum>(
                ParamInfos.SurfaceTreatmentType, GH_ParamAccess.item, (int)TModel.SurfaceTreatment.SurfaceTypeEnum.FINISH_1));
            pManager.AddNumberParameter(ParamInfos.SurfaceTreatmentThickness.Name, ParamInfos.SurfaceTreatmentThickness.NickName,
                ParamInfos.SurfaceTreatmentThickness.Description, GH_ParamAccess.item, 1);
            pManager.AddParameter(new EnumParam<TModel.SurfaceTreatment.SurfaceColorEnum>(ParamInfos.SurfaceTreatmentColor, GH_ParamAccess.item,
                ((int)TModel.SurfaceTreatment.SurfaceColorEnum.COL0)));

            pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description, GH_ParamAccess.item);

            // This runs before base.RegisterInputParams, so only the parameters added in this
            // method are made optional.
            for (int i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaSurfaceTreatment);

            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs input = new SolverInputs(false, false);

            #region Input retrieval
            GH_Structure<GH_Goo<TModel.ModelObject>> teklaPartInput;
            if (!DA.GetDataTree(ParamInfos.TeklaPart.Name, out teklaPartInput) || teklaPartInput.DataCount == 0)
            {
                input.EmptyInputs = true;
            }
            // Flattens the part tree into one list in tree order. Null items and values that are
            // not Parts become null instead of being dropped, so part i still pairs with boundary
            // branch i later.
            List<TModel.Part> fatherParts = teklaPartInput.Select(b => b == null ? null : b.Value as TModel.Part).ToList();


            GH_Structure<IGH_GeometricGoo> boundaryInput;
            if (!DA.GetDataTree(ParamInfos.Boundary.Name, out boundaryInput) || boundaryInput.DataCount == 0)
            {
                input.EmptyInputs = true;
            }

            GH_Structure<IGH_GeometricGoo> surfaceDirectionInput;
            // There is no empty check here: directions are optional and are not paired with parts
            // by branch.
            DA.GetDataTree(ParamInfos.SurfaceDirection.Name, out surfaceDirectionInput);

            List<string> names = new List<string>();
            if (DA.GetDataList(ParamInfos.Name.Name, names))
            {
                names.Any();
            }
            List<object> surfaceTreatmentTypes = new List<object>();
            if (DA.GetDataList(ParamInfos.SurfaceTreatmentType.Name, surfaceTreatmentTypes))
            {
                surfaceTreatmentTypes.Any();
            }
            List<double> surfaceTreatmentThicknesses = new List<double>();
            if (DA.GetDataList(ParamInfos.SurfaceTreatmentThickness.Name, surfaceTreatmentThicknesses))
            {
                surfaceTreatmentThicknesses.Any();
            }
            List<object> surfaceTreatmentColors = new List<object>();
            if (DA.GetDataList(ParamInfos.SurfaceTreatmentColor.Name, surfaceTreatmentColors))
            {
                surfaceTreatmentColors.Any();
            }
            List<Attributes> userAttributesCollection = new List<Attributes>();
            List<string> udaInputString = new List<string>();
            // Missing or empty UDA text yields a single null entry, meaning no UDAs.
            if (!DA.GetDataList(ParamInfos.UDAInput.Name, udaInputString) || !udaInputString.Any())
            {
                userAttributesCollection.Add(null);
            }
            else
            {
                // A parse error flags bad input but does not stop the method; geometry is still
                // converted and userAttributesCollection stays empty.
                try
                {
                    userAttributesCollection = udaInputString
                        .Select(u => Tools.Attributes.Parse(u, true))
                        .ToList();
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "UDA parsing error: " + e.Message);
                    input.BadInputs = true;
                }
            }
            #endregion

            #region Geometry data conversion

            IList<TModel.Contour> contourPointsCollection;
            // With no boundary data there is nothing to convert, and EmptyInputs was already set
            // above.
            if (boundaryInput.DataCount == 0)
            {
                contourPointsCollection = new List<TModel.Contour>();
            }
            else
            {
                SetOutputStructure(boundaryInput, false);

                bool preserveWholeContour = true;
                bool polylineAsSegments = false;
                // Returns one list of contours per boundary branch, which the part matching below
                // depends on.
                IList<IList<TModel.Contour>> boundaryPointBranches =
                    GeometryRhino2Tekla.GetContours(boundaryInput, preserveWholeContour, polylineAsSegments, MaxControlPointCount);

                // Warn if there are more parts than boundary branches
                if (fatherParts.Count > boundaryPointBranches.Count)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Thera are more input parts than input boundary lists/branches. This " +
                        "means that not every input part will be assigned a surface treatment.\n" +
                        "    Note that all the boundaries within a single boundary list will be assigned to the same part.\n" +
                        "    Graft the Boundary input to assign them to different parts, if that is the intention.");
                }

                // Re-match the parts and points if some parts were removed due to empty or invalid boundaries (refer to: GetContours)
                if (boundaryPointBranches.Count > 0)
                {
                    // Zip pairs part i with branch i and stops at the shorter list; each part is
                    // then repeated once per contour in its branch. For example, parts [P1, P2,
                    // P3] and branches [[c1, c2], [c3]] give [P1, P1, P2], and P3 gets no
                    // treatment.
                    fatherParts = fatherParts.Zip(boundaryPointBranches, (o, b) => Enumerable.Repeat(o, b.Count))
                        .SelectMany(r => r).ToList();
                }

                // At this point, the points should correspond to the parts by their index
                contourPointsCollection = boundaryPointBranches.SelectMany(b => b).ToList();
            }

            // Boundary data was given but no contour came out. A null first boundary item counts
            // as missing input and gives a warning; otherwise the geometry could not yield enough
            // points, which is an error.
            if (boundaryInput.DataCount > 0 && !contourPointsCollection.Any())
            {
                if (boundaryInput.First() == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ParamInfos.Boundary.Name + " input is null or invalid.");
                    input.EmptyInputs = true;
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to extract enough boundary points from supplied geometry.");
                    input.BadInputs = true;
                }
            }

            // Direction curves are flattened across all branches into one list of point pairs, so
            // their tree structure is not kept.
            IList<Tuple<Tekla.Structures.Geometry3d.Point, Tekla.Structures.Geometry3d.Point>> endpointsCollection =
                GeometryRhino2Tekla.GetCurveEndpoints(surfaceDirectionInput.FlattenData());

            #endregion

            #region Enums conversion

            // Each type value is converted separately; any value for which ObjectToEnumValue
            // returns null falls back to FINISH_1, the same as the input default.
            List<TModel.SurfaceTreatment.SurfaceTypeEnum> types =
                surfaceTreatmentTypes.Select(t =>
                    EnumHelpers.ObjectToEnumValue<TModel.SurfaceTreatment.SurfaceTypeEnum>(t) ??
                    TModel.SurfaceTreatment.SurfaceTypeEnum.FINISH_1).ToList();
            // Colors follow the same rule, with COL0 as the fallback.
            List<TModel.SurfaceTreatment.SurfaceColorEnum> colors =
                surfaceTreatmentColors.Select(c =>
                    EnumHelpers.ObjectToEnumValue<TModel.SurfaceTreatment.SurfaceColorEnum>(c) ??
                    TModel.SurfaceTreatment.SurfaceColorEnum.COL0).ToList();

            #endregion

            // Only parts and contours share indices here; names, types, thicknesses, colors and
            // UDAs keep their own lengths.
            SurfaceTreatmentSolverInput solverInput = new SurfaceTreatmentSolverInput
            {
                FatherParts = fatherParts,
                ContourPointsCollection = contourPointsCollection,
                EndpointsCollection = endpointsCollection,
                Names = names,
                Types = types,
                Thicknesses = surfaceTreatmentThicknesses,
                Colors = colors,
                UDAs = userAttributesCollection
            };

            input.Add(solverInput);
            return input;
        }

        public override GH_Exposure Exposure { get { return GH_Exposure.tertiary; } }
        protected override Bitmap Icon { get { return Properties.Resources.SurfaceTreatmentPartFace; } }
    }
}
