/*
 * Collects lofted plate inputs for one solve: a tree of base geometry and a tree of face types. It
 * flags missing data as empty and unusable geometry as bad, then converts the geometry with
 * GeometryRhino2Tekla.GetLoftedPlateInput. Each face type is mapped to an enum value, falling back
 * to finished. Everything is packed into one LoftedPlateSolverInput, the shared part attributes
 * are added, and it is returned inside SolverInputs. Its own parameters are registered before the
 * base ones, so they come first among the inputs.
 */
using Grasshopper.Kernel;
using System;
using System.Linq;
using AllaTo.Types;
using AllaTo.Tools;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
  /// <summary>
  /// This component is intended as a base for the lofted plate class.
  /// </summary>
  public class CreateLoftedPlateBaseComponent : CreatePartComponent
  {
    public CreateLoftedPlateBaseComponent(GH_InstanceDescription info, PartAttributes defaultAttributes)
      : base(info, defaultAttributes)
    {
    }

    #region GH IO Methods
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter(
          ParamInfos.LoftedPlateBaseCurves.Name,
          ParamInfos.LoftedPlateBaseCurves.NickName,
          ParamInfos.LoftedPlateBaseCurves.Description,
          GH_ParamAccess.tree
      );
      pManager.Last().Optional = true;

      pManager.AddParameter(new EnumParam<LoftedPlate.LoftedPlateFaceTypeEnum>(
          ParamInfos.LoftedPlateFaceTypes,
          GH_ParamAccess.tree,
          LoftedPlate.LoftedPlateFaceTypeEnum.LOFTED_PLATE_FINISHED)
      );
      pManager.Last().Optional = true;

      base.RegisterInputParams(pManager);
    }

    #endregion

    protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
    {
      var Result = new SolverInputs(false, false);

      // An absent or zero-item curve tree marks the inputs as empty instead of raising an error.
      if (!DA.GetDataTree(ParamInfos.LoftedPlateBaseCurves.Name, out GH_Structure<IGH_GeometricGoo> _baseCurvesCollection) || _baseCurvesCollection.DataCount == 0)
      {
        Result.EmptyInputs = true;
      }

      DA.GetDataTree(ParamInfos.LoftedPlateFaceTypes.Name, out GH_Structure<GH_Integer> _faceTypes);

      // The output tree is shaped after the incoming curve tree.
      SetOutputStructure(_baseCurvesCollection, true);

      var baseCurves = GeometryRhino2Tekla.GetLoftedPlateInput(_baseCurvesCollection, 99);
      if (_baseCurvesCollection.DataCount > 0)
      {
        // A loft needs at least two curves in the first converted branch. A null first item is
        // reported as an error and treated as empty. Non-null geometry that cannot be turned into
        // two curves is a warning and marks the inputs as bad.
        if (!baseCurves.Any() || baseCurves.First().Count < 2)
        {
          if (_baseCurvesCollection.First() == null)
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ParamInfos.LoftedPlateBaseCurves.Name + " input is null or invalid.");
            Result.EmptyInputs = true;
          }
          else
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Unable to extract curves from supplied geometries. To create a Lofted Plate, you need at least two curves as a list input.");
            Result.BadInputs = true;
          }
        }
      }


      // Each face-type item that cannot be converted to the enum becomes LOFTED_PLATE_FINISHED
      // rather than failing the solve.
      var faceTypes = _faceTypes.Select(t =>
      {
        var enumVal = EnumHelpers.ObjectToEnumValue<LoftedPlate.LoftedPlateFaceTypeEnum>(t);
        return enumVal ?? LoftedPlate.LoftedPlateFaceTypeEnum.LOFTED_PLATE_FINISHED;


      }).ToList();

      var input = new LoftedPlateSolverInput()
      {
        BaseCurvesCollection = baseCurves,
        FaceTypes = faceTypes
      };

      // Fills the part attributes (the inputs registered by the base class) into the same input
      // object before it is added.
      SetPartSolverInputAttributes(DA, input);

      // The whole curve tree and face-type list go into a single input rather than one input per
      // branch.
      Result.Add(input);

      return Result;
    }
  }
}
