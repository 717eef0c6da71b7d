/*
 * Base class for reinforcement components. It registers optional rebar, hook and cover attribute
 * inputs and offers RegisterFatherInputParam, which a subclass calls to add a host-part input of
 * type Part. SetReinforcementSolverInputAttributes reads all four inputs into an
 * IReinforcementSolverInput. Any rebar attribute left unset is taken from the defaults passed to
 * the constructor. The method reports whether a father part was supplied.
 */
using Grasshopper.Kernel.Types;
using System.Collections.Generic;
using AllaTo.Types;
using AllaTo.Tools;
using Tekla.Structures.Model;
using System.Linq;

namespace AllaTo.Components
{
    /// <summary>
    /// component for creating reinforcement.
    /// </summary>
    public abstract class CreateReinforcementComponent : CreateModelObjectComponent
    {
        #region Fields
        /// <summary>
        /// Defaults given by the subclass; GetRebarAttributes copies each missing rebar field from
        /// here.
        /// </summary>
        private RebarAttributes _defaultAttributes;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="info"></param>
        public CreateReinforcementComponent(Grasshopper.Kernel.GH_InstanceDescription info, RebarAttributes defaultAttributes)
            : base(info)
        {
            _defaultAttributes = defaultAttributes;
            DeleteOnInputModifications = false;
            DeleteOnInputModificationsVisible = true;
        }
        #endregion

        #region RegisterInputParams
        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            // The three attribute inputs are optional and are added before the base class inputs.
            pManager.AddParameter(new RebarAttributesParam(ParamInfos.RebarAttributes, Grasshopper.Kernel.GH_ParamAccess.item));
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddParameter(new HookAttributesParam(ParamInfos.HookAttributes, Grasshopper.Kernel.GH_ParamAccess.item));
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddParameter(new CoverAttributesParam(ParamInfos.CoverAttributes, Grasshopper.Kernel.GH_ParamAccess.item));
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }
        /// <summary>
        /// CreateSingleRebarComponent calls this before registering its own inputs, which puts the
        /// father part ahead of the shape and attribute inputs.
        /// </summary>
        protected void RegisterFatherInputParam(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.RebarFatherPart, Grasshopper.Kernel.GH_ParamAccess.item, typeof(Part)));
            pManager[pManager.ParamCount - 1].Optional = true;
        }
        #endregion

        #region SolutionRegisterOutputParams
        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }
        #endregion

        #region Input Methods
        private List<ModelObject> GetFatherObjects(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            var ghFatherObjects = new List<GH_Goo<ModelObject>>();
            // A missing input and an empty list both give null, which makes
            // SetReinforcementSolverInputAttributes return false.
            if (!DA.GetDataList(ParamInfos.RebarFatherPart.Name, ghFatherObjects) || !ghFatherObjects.Any())
            {
                return null;
            }
            return ghFatherObjects.Select(b => b.Value).ToList();
        }

        private List<RebarAttributes> GetRebarAttributes(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            List<GH_Goo<RebarAttributes>> inAttributes = new List<GH_Goo<RebarAttributes>>();
            List<RebarAttributes> rebarAttributes = new List<RebarAttributes>();

            // With no attribute input, one blank RebarAttributes is used, so the returned list
            // always has at least one entry and every entry is filled from the defaults below.
            if (!DA.GetDataList(ParamInfos.RebarAttributes.Name, inAttributes) || !inAttributes.Any())
            {
                rebarAttributes.Add(new RebarAttributes());
            }
            else
            {
                // Null entries become blank attributes instead of being dropped, so every position
                // in the list gets default values.
                rebarAttributes = inAttributes.Select(a => { return a != null ? a.Value : new RebarAttributes(); }).ToList();
            }
            foreach (var attr in rebarAttributes)
            {
                // The ?? operator fills only null fields, so an empty but non-null string from the
                // input is kept as it is.
                attr.Name = attr.Name ?? _defaultAttributes.Name;
                attr.Size = attr.Size ?? _defaultAttributes.Size;
                attr.Grade = attr.Grade ?? _defaultAttributes.Grade;
                // ToArray gives each attribute its own radius array instead of sharing the
                // default's array.
                attr.RadiusValues = attr.RadiusValues ?? _defaultAttributes.RadiusValues.ToArray();
                // Class uses a greater-than-zero test, so both 0 and the -1 that
                // RebarAttributesComponent writes for a missing class fall back to the default.
                attr.Class = attr.Class > 0 ? attr.Class : _defaultAttributes.Class;
                // A new NumberingSeries is built from the default's prefix and start number, so
                // the default object itself is never handed out.
                attr.NumberingSeries = attr.NumberingSeries ?? new NumberingSeries(_defaultAttributes.NumberingSeries.Prefix, _defaultAttributes.NumberingSeries.StartNumber);
                attr.Phase = attr.Phase ?? _defaultAttributes.Phase;
                attr.UDAs = attr.UDAs ?? _defaultAttributes.UDAs;
                // Strips a trailing ".0" from the size, e.g. "12.0" becomes "12".
                if (attr.Size.Contains(".0"))
                {
                    attr.Size = attr.Size.Substring(0, attr.Size.LastIndexOf(".0"));
                }
            }

            return rebarAttributes;
        }

        private List<HookAttributes> GetHookAttributes(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            var inHook = new List<GH_Goo<HookAttributes>>();
            // Unlike rebar attributes, hook attributes get no defaults, and null entries stay null
            // in the returned list.
            if (!DA.GetDataList(ParamInfos.HookAttributes.Name, inHook))
            {
                return null;
            }
            return inHook.Select(a => { if (a == null) return null; return a.Value; }).ToList();
        }
        private List<CoverAttributes> GetCoverAttributes(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            var inCover = new List<GH_Goo<CoverAttributes>>();
            if (!DA.GetDataList(ParamInfos.CoverAttributes.Name, inCover))
            {
                return null;
            }
            return inCover.Select(a => { if (a == null) return null; return a.Value; }).ToList();
        }
        /// <summary>
        /// All four properties are always assigned. The return value depends only on the father
        /// objects.
        /// </summary>
        protected bool SetReinforcementSolverInputAttributes(Grasshopper.Kernel.IGH_DataAccess DA, IReinforcementSolverInput solverInput)
        {
            solverInput.FatherObjects = GetFatherObjects(DA);
            solverInput.RebarAttributes = GetRebarAttributes(DA);
            solverInput.HookAttributes = GetHookAttributes(DA);
            solverInput.CoverAttributes = GetCoverAttributes(DA);
            return solverInput.FatherObjects != null;
        }
        #endregion
    }
}
