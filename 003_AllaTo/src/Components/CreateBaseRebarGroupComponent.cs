/*
 * Base for rebar-group components that turns range geometry and group attribute inputs into a
 * prepared solver input. Derived classes call SetBaseRebarGroupSolverInputAttributes, which takes
 * start and end points from the ranges only when the solver input has none. It then attaches group
 * attributes whose unset values are filled from the constructor's defaults, and hands over to the
 * inherited SetReinforcementSolverInputAttributes.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;

namespace AllaTo.Components
{
    public abstract class CreateBaseRebarGroupComponent : CreateReinforcementComponent
    {
        /// <summary>
        /// Fallback for group attribute values left unset; DefaultAttributes.RebarGroup is used
        /// when the constructor receives null.
        /// </summary>
        private RebarGroupAttributes _defaultGroupAttributes;

        public CreateBaseRebarGroupComponent(GH_InstanceDescription info, RebarAttributes defaultAttributes, RebarGroupAttributes defaultGroupAttributes) : base(info, defaultAttributes)
        {
            _defaultGroupAttributes = defaultGroupAttributes ?? DefaultAttributes.RebarGroup;
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Registered before the inherited inputs, with the group attributes added after them,
            // so the range input comes first on the component and the attributes input last.
            pManager.AddGeometryParameter(ParamInfos.RebarRange.Name, ParamInfos.RebarRange.NickName, ParamInfos.RebarRange.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);

            pManager.AddParameter(new RebarGroupAttributesParam(ParamInfos.RebarGroupAttributes, GH_ParamAccess.list));
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        private List<RebarGroupAttributes> GetRebarGroupAttributes(IGH_DataAccess DA)
        {
            var rebarGroupAttributesGoo = new List<GH_Goo<RebarGroupAttributes>>();
            var rebarGroupAttributes = new List<RebarGroupAttributes>();

            // Missing or empty input yields one default-constructed entry, so the returned list is
            // never empty; null items are likewise replaced by new instances.
            if (!DA.GetDataList(ParamInfos.RebarGroupAttributes.Name, rebarGroupAttributesGoo) || !rebarGroupAttributesGoo.Any())
            {
                rebarGroupAttributes.Add(new RebarGroupAttributes());
            }
            else
            {
                rebarGroupAttributes = rebarGroupAttributesGoo.Select(a => a != null ? a.Value : new RebarGroupAttributes()).ToList();
            }

            foreach (var attrs in rebarGroupAttributes)
            {
                // Types that are zero or negative count as unset, so an ExcludeType of -1 takes
                // the default's ExcludeType; a null Spacings gets its own array copy of the
                // default spacings.
                attrs.Spacings = attrs.Spacings ?? _defaultGroupAttributes.Spacings.ToArray();
                attrs.SpacingType = attrs.SpacingType > 0 ? attrs.SpacingType : _defaultGroupAttributes.SpacingType;
                attrs.ExcludeType = attrs.ExcludeType > 0 ? attrs.ExcludeType : _defaultGroupAttributes.ExcludeType;
                attrs.StirrupType = attrs.StirrupType > 0 ? attrs.StirrupType : _defaultGroupAttributes.StirrupType;
            }
            return rebarGroupAttributes;
        }

        protected IList<IList<Point>> GetRangePoints(IGH_DataAccess DA)
        {
            var geometricGooRanges = new List<IGH_GeometricGoo>();
            // The return value is ignored, so an unconnected input passes an empty list on to the
            // converter.
            DA.GetDataList(ParamInfos.RebarRange.Name, geometricGooRanges);
            var rangePoints = GeometryRhino2Tekla.GetRebarRanges(geometricGooRanges);

            return rangePoints;
        }

        protected bool SetBaseRebarGroupSolverInputAttributes(IGH_DataAccess DA, IBaseRebarGroupSolverInput solverInput)
        {
            // Points already on the solver input win over the ranges; each range gives its first
            // point as start and its last as end, and an empty range gives the default value for
            // both.
            if (solverInput.StartPoints == null || !solverInput.StartPoints.Any())
            {
                var rangePoints = GetRangePoints(DA);
                solverInput.StartPoints = rangePoints.Select(g => g.FirstOrDefault()).ToList();
                solverInput.EndPoints = rangePoints.Select(g => g.LastOrDefault()).ToList();
            }

            solverInput.GroupAttributes = GetRebarGroupAttributes(DA);

            return SetReinforcementSolverInputAttributes(DA, solverInput);
        }
    }
}
