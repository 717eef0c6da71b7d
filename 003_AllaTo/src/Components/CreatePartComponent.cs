/*
 * Abstract base for part-creating components that registers the profile, part-attributes,
 * position, numbering and optional deforming-attributes inputs ahead of the base inputs, and turns
 * their data trees into flat lists on an IPartSolverInput. Subclasses call
 * SetPartSolverInputAttributes while solving, and may then call FilterInputAttributes to keep only
 * the entries at chosen indexes. The default attributes given to the constructor travel with the
 * solver input as DefaultPartAttributes and supply the fallback profile.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;
using Position = Tekla.Structures.Model.Position;
using GH_IO.Serialization;
using AllaTo.Properties;

namespace AllaTo.Components
{
    public abstract class CreatePartComponent : CreateModelObjectComponent
    {
        /// <summary>
        /// Defaults supplied by the subclass; never null after construction, because a null
        /// argument is replaced by a new PartAttributes.
        /// </summary>
        private AllaTo.Types.PartAttributes _defaultAttributes;

        /// <summary>
        /// Subclasses override this to true to get the deforming-attributes input; it is read both
        /// when registering inputs and when filling the solver input, so the two stay consistent.
        /// </summary>
        public virtual bool ShowDeformingAttributesInput => false;

        protected CreatePartComponent(GH_InstanceDescription info, AllaTo.Types.PartAttributes defaultAttributes)
            : base(info)
        {
            this._defaultAttributes = defaultAttributes ?? new AllaTo.Types.PartAttributes();
        }

        #region Component Methods

        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);
        }

        public override bool Write(GH_IWriter writer)
        {
            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            return base.Read(reader);
        }

        #endregion

        /// <summary>
        /// Inputs are registered in a fixed order, all with list access and all optional, before
        /// the base class adds its own; each Optional line targets the parameter just added through
        /// ParamCount - 1.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName,
                ParamInfos.Profile.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new PartAttributesParam(ParamInfos.PartAttributes, GH_ParamAccess.list));
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new PositionParam(ParamInfos.Position, GH_ParamAccess.list));
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new NumberingAttributesParam(ParamInfos.NumberingAttributes, GH_ParamAccess.list));
            pManager[pManager.ParamCount - 1].Optional = true;

            if (ShowDeformingAttributesInput)
            {
                pManager.AddParameter(new DeformingAttributesParam(ParamInfos.DeformingAttributes, GH_ParamAccess.list));
                pManager[pManager.ParamCount - 1].Optional = true;
            }

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// Always returns at least one entry: a missing or empty tree yields a single new
        /// PartAttributes, and null items are replaced by new ones. All branches are flattened into
        /// one list in branch order.
        /// </summary>
        private List<PartAttributes> GetPartAttributes(IGH_DataAccess DA)
        {
            List<PartAttributes> partAttributes = new List<PartAttributes>();

            if (!DA.GetDataTree(ParamInfos.PartAttributes.Name, out GH_Structure<GH_Goo<PartAttributes>> paTree) ||
                paTree.IsEmpty)
            {
                partAttributes.Add(new PartAttributes());
            }
            else
            {
                partAttributes = paTree.Select(a => a != null ? a.Value : new PartAttributes()).ToList();
            }

            return partAttributes;
        }

        /// <summary>
        /// Returns null rather than an empty list when the input is missing or empty, so callers
        /// can tell "no input" from data; each value passes through Clone, and null items stay null
        /// through the ?. operator.
        /// </summary>
        private List<Position> GetPositions(IGH_DataAccess DA)
        {
            if (!DA.GetDataTree(ParamInfos.Position.Name, out GH_Structure<GH_Goo<Position>> positionTree) ||
                positionTree.IsEmpty) return null;
            return positionTree.Select(a => a?.Value.Clone()).ToList();
        }

        /// <summary>
        /// Same pattern as GetPositions: null when there is no data, otherwise a flattened list of
        /// cloned values.
        /// </summary>
        private List<NumberingAttributes> GetNumberingAttributes(IGH_DataAccess DA)
        {
            if (!DA.GetDataTree(ParamInfos.NumberingAttributes.Name, out GH_Structure<GH_Goo<NumberingAttributes>> naTree) ||
                naTree.IsEmpty) return null;
            return naTree.Select(a => a?.Value.Clone()).ToList();
        }

        protected List<DeformingAttributes> GetDeformingAttributes(IGH_DataAccess DA)
        {
            if (!DA.GetDataTree(ParamInfos.DeformingAttributes.Name, out GH_Structure<GH_Goo<DeformingAttributes>> naTree) ||
                naTree.IsEmpty) return null;
            return naTree.Select(a => a?.Value.Clone()).ToList();
        }

        /// <summary>
        /// Only the first string is checked: if it is null, empty or whitespace the whole list is
        /// cleared, so ["", "HEA300"] becomes empty while ["HEA300", ""] is kept as it is.
        /// </summary>
        private List<string> GetProfiles(IGH_DataAccess DA)
        {
            if (!DA.GetDataTree(ParamInfos.Profile.Name, out GH_Structure<GH_String> paTree) || paTree.IsEmpty)
                return null;
            List<string> profiles = paTree.Select(p => p?.Value).ToList();
            if (string.IsNullOrWhiteSpace(profiles.FirstOrDefault())) profiles.Clear();
            return profiles;
        }

        /// <summary>
        /// Fills the solver input from this solve's data access. Profiles already set on the solver
        /// input are kept, and DeformingAttributes is left untouched when that input is not shown.
        /// </summary>
        protected void SetPartSolverInputAttributes(IGH_DataAccess DA, IPartSolverInput solverInput)
        {
            solverInput.PartAttributes = GetPartAttributes(DA);
            solverInput.DefaultPartAttributes = _defaultAttributes;
            solverInput.Positions = GetPositions(DA);
            solverInput.NumberingAttributes = GetNumberingAttributes(DA);
            if (ShowDeformingAttributesInput)
            {
                solverInput.DeformingAttributes = GetDeformingAttributes(DA);
            }

            if (solverInput.Profiles == null) solverInput.Profiles = GetProfiles(DA);
            // The default profile is used only when profiles and part attributes are both null or
            // empty.
            if ((solverInput.Profiles == null || !solverInput.Profiles.Any()) && (
                solverInput.PartAttributes == null ||
                !solverInput.PartAttributes.Any()))
                solverInput.Profiles = new List<string> { _defaultAttributes.Profile };
        }

        /// <summary>
        /// For each list, keeps the items whose index is in attributeIndexes plus the list's last
        /// item, in their original order; for example, indexes {0, 2} on a five-item list keep
        /// items 0, 2 and 4. Null lists stay null, and indexes beyond a list's length match
        /// nothing.
        /// </summary>
        protected void FilterInputAttributes(IPartSolverInput solverInput, IEnumerable<int> attributeIndexes)
        {
            solverInput.Profiles = solverInput.Profiles?.Where((a, i) =>
                attributeIndexes.Concat(new[] { solverInput.Profiles.Count - 1 }).Contains(i)).ToList();
            solverInput.PartAttributes = solverInput.PartAttributes?.Where((a, i) =>
                attributeIndexes.Concat(new[] { solverInput.PartAttributes.Count - 1 }).Contains(i)).ToList();
            solverInput.Positions = solverInput.Positions?.Where((a, i) =>
                attributeIndexes.Concat(new[] { solverInput.Positions.Count - 1 }).Contains(i)).ToList();
            solverInput.NumberingAttributes = solverInput.NumberingAttributes?.Where((a, i) =>
                attributeIndexes.Concat(new[] { solverInput.NumberingAttributes.Count - 1 }).Contains(i)).ToList();
            solverInput.DeformingAttributes = solverInput.DeformingAttributes?.Where((a, i) =>
                attributeIndexes.Concat(new[] { solverInput.DeformingAttributes.Count - 1 }).Contains(i)).ToList();
        }
    }
}
