/*
 * Builds a beam-extrusion request from a list of points, the inherited part inputs and a fitting
 * type. Points are converted to Tekla points. The fitting type falls back to ByBeamAxis when it is
 * not given. Part attributes are filled in by the base helper before the request is added to the
 * SolverInputs.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using RhinoPoint3d = Rhino.Geometry.Point3d;

namespace AllaTo.Components
{
    public class ExtrudeBeamsComponent : CreatePartComponent
    {
        public ExtrudeBeamsComponent()
            : base(ParamInfos.ExtrudeBeamsComponent, DefaultAttributes.BeamExtruder)
        {

        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter(ParamInfos.Points.Name, ParamInfos.Points.NickName, ParamInfos.Points.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Base part inputs go between the points input and the fitting type, so the fitting
            // type is registered last.
            base.RegisterInputParams(pManager);

            // The enum's default is stored as its integer value, which makes ByBeamAxis the preset
            // choice.
            pManager.AddParameter(new EnumParam<BeamExtruderSolverInput.FittingTypeEnum>(ParamInfos.FittingType, GH_ParamAccess.item,
                (int)BeamExtruderSolverInput.FittingTypeEnum.ByBeamAxis));
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeams);
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInput = new SolverInputs(false, false);
            var points = new List<RhinoPoint3d>();
            object ghFittingType = null;

            if (!DA.GetDataList(ParamInfos.Points.Name, points) || !points.Any())
            {
                solverInput.EmptyInputs = true;
            }

            // A failed read resets the value to null, so the ?? in the initializer below picks
            // ByBeamAxis.
            if (!DA.GetData(ParamInfos.FittingType.Name, ref ghFittingType))
            {
                ghFittingType = null;
            }

            // Zero points has already been flagged as empty input, so only a single point reaches
            // this warning; for example, one point gives BadInputs, and two or more pass.
            if (points.Any() && points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Not enough points in input");
                solverInput.BadInputs = true;
            }

            var beamExtruderSolverInput = new BeamExtruderSolverInput
            {
                Points = points.Select(p => GeometryHelper.GetTeklaPoint(p)).ToList(),
                FittingType = ghFittingType.ObjectToEnumValue<BeamExtruderSolverInput.FittingTypeEnum>()
                    ?? BeamExtruderSolverInput.FittingTypeEnum.ByBeamAxis
            };

            // Fills the shared part fields of the request from this component's inherited inputs.
            SetPartSolverInputAttributes(DA, beamExtruderSolverInput);

            solverInput.Add(beamExtruderSolverInput);

            return solverInput;
        }

        /// <summary>
        /// Places the component in the tertiary group of its ribbon tab.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.BeamExtruder;
    }
}
