/*
 * Builds Tekla beam solver inputs from a tree of Rhino curves. The steel and concrete beam
 * components share this code and differ only in default attributes and icon. GetSolverInput
 * converts each curve into point lists and rejects unusable input with runtime messages. It then
 * splits the lists: lists with two or fewer points become straight Beam inputs, longer lists
 * become PolyBeam inputs. Once validation passes, both inputs are added. Each gets attributes
 * filtered to its own indices and an output filter naming the flattened indices it fills, so the
 * results map back onto the tree given to SetOutputStructure.
 */
using System;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
  public class CreateSteelBeamComponent : CreateBeamBaseComponent
  {
    public CreateSteelBeamComponent()
      : base(ParamInfos.CreateSteelBeamComponent, DefaultAttributes.SteelBeam, Beam.BeamTypeEnum.BEAM)
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      base.RegisterInputParams(pManager);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      base.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);
      base.RegisterOutputParams(pManager);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;
    protected override System.Drawing.Bitmap Icon => Properties.Resources.SteelBeam;
  }

  public class CreateConcreteBeamComponent : CreateBeamBaseComponent
  {
    public CreateConcreteBeamComponent()
      : base(ParamInfos.CreateConcreteBeamComponent, DefaultAttributes.ConcreteBeam, Beam.BeamTypeEnum.BEAM)
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      base.RegisterInputParams(pManager);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      base.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);
      base.RegisterOutputParams(pManager);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;
    protected override System.Drawing.Bitmap Icon => Properties.Resources.ConcreteBeam;
  }

  public abstract class CreateBeamBaseComponent : CreatePartComponent
  {
    private readonly Beam.BeamTypeEnum _beamType;

    public override bool ShowDeformingAttributesInput => true;

    public CreateBeamBaseComponent(GH_InstanceDescription info, Types.PartAttributes defaultAttributes, Beam.BeamTypeEnum beamType)
     : base(info, defaultAttributes)
    {
      _beamType = beamType;
      // The max control point count is passed to the curve conversion in GetSolverInput.
      MaxControlPointCountVisible = true;
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter(
        ParamInfos.Curve.Name,
        ParamInfos.Curve.NickName,
        ParamInfos.Curve.Description,
        GH_ParamAccess.tree);
      // The input is optional so that an unconnected curve input reaches GetSolverInput and is
      // flagged as EmptyInputs there.
      pManager[pManager.ParamCount - 1].Optional = true;

      base.RegisterInputParams(pManager);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      base.RegisterOutputParams(pManager);
    }

    protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
    {
      var solverInput = new SolverInputs();

      // Processing continues after empty input is flagged, so the output structure is still set
      // from the tree.
      if (!DA.GetDataTree(ParamInfos.Curve.Name, out GH_Structure<IGH_GeometricGoo> inputCurves) || inputCurves.DataCount == 0)
        solverInput.EmptyInputs = true;

      SetOutputStructure(inputCurves);

      var forceDecompose = false;
      // The per-curve results are flattened into one point list per path. Each list's position in
      // this flat list is the index used by the attribute and output filters below.
      var points = GeometryRhino2Tekla.GetPolyLinesForBeams(inputCurves, forceDecompose, MaxControlPointCount).SelectMany(p => p).ToList();
      if (inputCurves.DataCount > 0 && !points.Any())
      {
        // A null first item is reported as an error and treated as empty input rather than as bad
        // geometry.
        if (inputCurves.First() == null)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"{ParamInfos.Curve.Name} input is null or invalid.");
          solverInput.EmptyInputs = true;
          return solverInput;
        }
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Unable to extract points from supplied geometry.");
        solverInput.BadInputs = true;
        return solverInput;
      }

      // A single degenerate path anywhere rejects the whole input, and nothing is added to
      // solverInput.
      if (points.Any(p => p.Count < 2))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "The curve input contains only one (unique) point.");
        solverInput.BadInputs = true;
        return solverInput;
      }

      if (points.Any(p => p.Count == 2 && p[0] == p[1]))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "The input curve is a line with zero length.");
        solverInput.BadInputs = true;
        return solverInput;
      }

      // Groups lists by whether they have at most two points, keeping original indices. For
      // example, point counts [2, 5, 2] give true → {0, 2} and false → {1}.
      var dic = points.Select((p, i) => new { Index = i, Points = p }).GroupBy(g => g.Points.Count <= 2).ToDictionary(g => g.Key, g => g.ToDictionary(y => y.Index, y => y.Points));

      var beamPlaneInput = dic.ContainsKey(true) ? dic[true] : null;
      var polyBeamPlaneInput = dic.ContainsKey(false) ? dic[false] : null;

      // With two points, the first and last points are the start and end. One-point lists were
      // already rejected above.
      var beamInput = new BeamSolverInput
      {
        Type = _beamType,
        StartPoints = beamPlaneInput?.Select(p => p.Value.First()).ToList(),
        EndPoints = beamPlaneInput?.Select(p => p.Value.Last()).ToList()
      };
      SetPartSolverInputAttributes(DA, beamInput);

      // Attributes are narrowed to beam indices only when polybeams are also present. With only
      // one kind, every index already belongs to it.
      if (beamPlaneInput != null && polyBeamPlaneInput != null && polyBeamPlaneInput.Any())
        FilterInputAttributes(beamInput, beamPlaneInput.Keys);

      solverInput.Add(beamInput);

      var polyBeamInput = new PolyBeamSolverInput
      {
        Type = (PolyBeam.PolyBeamTypeEnum)_beamType,
        PointsCollection = polyBeamPlaneInput?.Values.ToList()
      };

      SetPartSolverInputAttributes(DA, polyBeamInput);
      if (polyBeamPlaneInput != null && beamPlaneInput != null && beamPlaneInput.Any())
        FilterInputAttributes(polyBeamInput, polyBeamPlaneInput.Keys);

      solverInput.Add(polyBeamInput);

      // The output filters are registered only for the kinds that actually occur, tying each model
      // object type to its flat indices.
      if (beamPlaneInput != null && beamPlaneInput.Any())
        AddOutputStructureFilter(beamInput.GetModelObjectType(), beamPlaneInput.Keys);

      if (polyBeamPlaneInput != null && polyBeamPlaneInput.Any())
        AddOutputStructureFilter(polyBeamInput.GetModelObjectType(), polyBeamPlaneInput.Keys);

      return solverInput;
    }
  }
}
