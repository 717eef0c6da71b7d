/*
 * Builds Tekla plate solver input from a tree of boundary geometry. CreateSlabComponent is a
 * concrete variant that supplies slab default attributes, its output parameter and an icon.
 * GetSolverInput converts the boundaries to contour point lists, with the explode-polyline and
 * closed-loop flags and the max control point count. It flags empty or unusable input with runtime
 * messages. It then adds one PlateSolverInput holding all contours together with the part
 * attributes.
 */
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Rhino.Geometry;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
  public abstract class CreatePlateBaseComponent : CreatePartComponent
  {
    public CreatePlateBaseComponent(GH_InstanceDescription info, Types.PartAttributes defaultAttributes)
      : base(info, defaultAttributes)
    {
      MaxControlPointCountVisible = true;
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter(
        ParamInfos.Boundary.Name,
        ParamInfos.Boundary.NickName,
        ParamInfos.Boundary.Description,
        GH_ParamAccess.tree);
      // The input is optional so that missing boundaries reach GetSolverInput and are flagged as
      // EmptyInputs instead of stopping the solve.
      pManager[pManager.ParamCount - 1].Optional = true;

      base.RegisterInputParams(pManager);
    }

    protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
    {
      var solverInput = new SolverInputs();

      if (!DA.GetDataTree(ParamInfos.Boundary.Name, out GH_Structure<IGH_GeometricGoo> boundaries) || boundaries.DataCount == 0)
        solverInput.EmptyInputs = true;

      SetOutputStructure(boundaries);

      var explodePolyline = true;
      var ensureClosedLoop = true;
      var contours = GeometryRhino2Tekla.GetContours(boundaries, explodePolyline, ensureClosedLoop, MaxControlPointCount).SelectMany(c => c).ToList();
      // Unlike the beam path, these checks do not return early. The plate input is still added,
      // and the EmptyInputs or BadInputs flags carry the outcome. A null first item here gives a
      // warning, not an error.
      if (boundaries.DataCount > 0 && !contours.Any())
      {
        if (boundaries.First() == null)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"{ParamInfos.Boundary.Name} input is null or invalid.");
          solverInput.EmptyInputs = true;
        }
        else
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to extract enough boundary points from supplied geometry.");
          solverInput.BadInputs = true;
        }
      }

      // All contours from every branch go into this single input, in flattened order.
      var plateInput = new PlateSolverInput
      {
        ContourPointsCollection = contours
      };
      SetPartSolverInputAttributes(DA, plateInput);

      solverInput.Add(plateInput);

      return solverInput;
    }
  }

  public class CreateSlabComponent : CreatePlateBaseComponent
  {
    public CreateSlabComponent()
      : base(ParamInfos.CreateSlabComponent, DefaultAttributes.Slab)
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      base.RegisterInputParams(pManager);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      // The slab output is registered before the base outputs, so it comes first in the output
      // list.
      base.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaSlab);
      base.RegisterOutputParams(pManager);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;
    protected override System.Drawing.Bitmap Icon => Properties.Resources.ConcreteSlab;
  }
}
