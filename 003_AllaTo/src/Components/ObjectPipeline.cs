/*
 * Collects Tekla model objects into a list output. It picks one of four model selector queries
 * depending on whether a selection filter name and an object type were supplied. Filter names for
 * the filter input's fixed strings are read from the standard property file directories, files of
 * type SObjGrp, both at registration and before every solve. Collected objects are kept in
 * _objects so the attributes can highlight them in Tekla. The component message shows the filter
 * and type used, and a context menu item re-runs the solve.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using System.Drawing;
using Tekla.Structures.Model;
using AllaTo.Types;
using AllaTo.Tools;
using System.Windows.Forms;
using Tekla.Structures.Dialog.UIControls;
using System.Linq;

namespace AllaTo.Components
{
    public class ObjectPipeline : TeklaComponentBase
    {
        /// <summary>
        /// The value -1 marks an object type input that could not be read, so the message logic can
        /// tell it apart from a real type.
        /// </summary>
        private const ModelObject.ModelObjectEnum InvalidObjectType = (ModelObject.ModelObjectEnum)(-1);

        private Param_FixedString _filterParam;
        /// <summary>
        /// Results of the last completed query, cleared at the start of a connected solve.
        /// HighlightObjects reads this list, so highlighting shows what the output holds.
        /// </summary>
        private readonly List<ModelObject> _objects = new();
        public ObjectPipeline() : base(ParamInfos.ObjectPipeline)
        {
        }

        public override void CreateAttributes()
        {
            base.m_attributes = new ObjectPipelineAttributes(this);
        }
        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalMenuItems(menu);
            Menu_AppendSeparator(menu);
            Menu_AppendItem(menu, ParamInfos.UpdateParameter.Name, UpdateParameterMenuItem_Clicked).ToolTipText = ParamInfos.UpdateParameter.Description;
        }
        private void UpdateParameterMenuItem_Clicked(object sender, EventArgs e)
        {
            RefreshModelObjects();
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The parameter must exist before RefreshFilterNames runs, because that method writes
            // its fixed strings into this instance.
            _filterParam = new(ParamInfos.SelectionFilter, GH_ParamAccess.item);
            RefreshFilterNames();

            pManager.AddParameter(_filterParam);
            pManager[pManager.ParamCount - 1].Optional = true;

            // ALL_OBJECTS is the default, passed as its integer value.
            pManager.AddParameter(new EnumParam<ModelObject.ModelObjectEnum>(ParamInfos.ObjectType, GH_ParamAccess.item, (int)ModelObject.ModelObjectEnum.ALL_OBJECTS));
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.TeklaModelObject, GH_ParamAccess.list));
        }

        private void RefreshFilterNames()
        {
            // Any exception is ignored, so the component still registers and solves without a
            // filter list. If listing the files fails, the previous strings stay, since clearing
            // happens only after the list is read.
            try
            {
                var modelObjGrFilters = EnvironmentFiles.GetMultiDirectoryFileList(
                    EnvironmentFiles.GetStandardPropertyFileDirectories(), "SObjGrp");
                _filterParam.ClearFixedStrings();
                _filterParam.AddFixedStrings(modelObjGrFilters);
            }
            catch
            {
            }
        }
        public void RefreshModelObjects()
        {
            ExpireSolution(true);
        }

        public void HighlightObjects()
        {
            ModelInteractor.HighlightAsync(_objects);
        }
        public void UnHighlightObjects()
        {
            ModelInteractor.HighlightAsync(null);
        }
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Without a Tekla connection the solve stops before touching _objects. The outputs
            // stay unset and the previous objects remain available for highlighting.
            if (!IsConnectedToTekla())
                return;
            _objects.Clear();
            // Refreshed on each solve so filter files added since loading are recognised by the
            // StringExists check.
            RefreshFilterNames();
            string filterName = null;
            var filterSet = DA.GetData(ParamInfos.SelectionFilter.Name, ref filterName);
            if (filterSet)
            {
                // An unknown filter name only warns; the name is still passed to the query below.
                if (!_filterParam.StringExists(filterName))
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No filter with that name found");
                }
            }
            var types = InvalidObjectType;
            object typeInput = null;
            bool typeSet = DA.GetData(ParamInfos.ObjectType.Name, ref typeInput);
            if (typeSet)
            {
                // A null from ObjectToEnumValue becomes the -1 marker, and typeSet stays true, so
                // a type-based query still runs with that value.
                types = EnumHelpers.ObjectToEnumValue<ModelObject.ModelObjectEnum>(typeInput) ?? InvalidObjectType;
                if (types == InvalidObjectType)
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No object type with that name found");
            }

            var modelObjectEnum = new Model().GetModelObjectSelector();

            ModelObjectEnumerator enumerator;
            // The four queries cover every combination: type and filter, type only, filter only,
            // or all objects when neither input has data.
            if (typeSet)
            {
                if (filterSet)
                    enumerator = modelObjectEnum.GetFilteredObjectsWithType(types, filterName);
                else
                    enumerator = modelObjectEnum.GetAllObjectsWithType(types);
            }
            else
            {
                if (filterSet)
                    enumerator = modelObjectEnum.GetObjectsByFilterName(filterName);
                else
                    enumerator = modelObjectEnum.GetAllObjects();
            }
            foreach (ModelObject mObj in enumerator)
            {
                _objects.Add(mObj);
            }

            // With no inputs the message reads "[no filter]" over "[all types]". An unreadable
            // type leaves the second line blank; a readable one shows the enum name in title case.
            var filterMessage = filterSet ? filterName : "[no filter]";
            var typeMessage = typeSet
                ? types != InvalidObjectType
                    ? types.ToString().ToTitleCase()
                    : ""
                : "[all types]";
            Message = filterMessage + "\n" + typeMessage;
            DA.SetDataList(ParamInfos.TeklaModelObject.Name, _objects.Select(o => new TeklaModelObjectGoo(o)));
        }

        public override GH_Exposure Exposure => GH_Exposure.quarternary;
        protected override Bitmap Icon => Properties.Resources.ObjectPipeline;
    }
}
