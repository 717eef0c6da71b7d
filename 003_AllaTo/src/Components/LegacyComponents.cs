using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;
//using AllaTo.Model.Drawing;
using AllaTo.Tools;
using AllaTo.Catalog;
//using AllaTo.Model;
using AllaTo.Types;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Point = Tekla.Structures.Geometry3d.Point;
#pragma warning disable CS0612

namespace AllaTo.Components
{
    #region Obsolete old Components

    /// <summary>
    /// Define the spacing and exclude attributes of a Tekla Structures rebar group
    /// </summary> 
    public class RebarGroupAttributesComponentOLD : TeklaComponentBase
    {
        public RebarGroupAttributesComponentOLD()
          : base(ParamInfos.RebarGroupAttributesComponent) { }

        // ################################ INPUT ######################################

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {

            pManager.AddIntegerParameter(
                ParamInfos.NumberOfBars.Name,
                ParamInfos.NumberOfBars.NickName,
                ParamInfos.NumberOfBars.Description,
                GH_ParamAccess.item);

            pManager.AddNumberParameter(
                ParamInfos.RebarSpacings.Name,
                ParamInfos.RebarSpacings.NickName,
                ParamInfos.RebarSpacings.Description,
                GH_ParamAccess.list);

            pManager.AddParameter(new EnumParam<BaseRebarGroup.RebarGroupSpacingTypeEnum>(
                ParamInfos.RebarSpacingType, GH_ParamAccess.item));

            pManager.AddParameter(new EnumParam<BaseRebarGroup.ExcludeTypeEnum>(
                ParamInfos.RebarExcludeType, GH_ParamAccess.item));

            // This loop runs after all four registrations, so every input of this component is
            // optional.
            for (var i = 0; i < pManager.ParamCount; i++)
                pManager[i].Optional = true;

        }

        // ################################ OUTPUT #####################################

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {

            // The single output carries the RebarGroupAttributesGoo built at the end of
            // SolveInstance.
            pManager.AddParameter(new RebarGroupAttributesParam(
                    ParamInfos.RebarGroupAttributes,
                    GH_ParamAccess.item)
           );

        }

        // ################################ SOLVER #####################################

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            var definition = new RebarGroupAttributes();

            // Get Custom Spacing
            
            object spacingInput = null;
            // A failed read resets spacingInput to null. Null later means "no spacing type
            // supplied", both for the bar-count branch and for the conversion fallback.
            if (!DA.GetData(ParamInfos.RebarSpacingType.Name, ref spacingInput))
                spacingInput = null;

            // A missing or unconvertible spacing type falls back to
            // SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH.
            definition.SpacingType = EnumHelpers.ObjectToEnumValue<BaseRebarGroup.RebarGroupSpacingTypeEnum>(spacingInput) ??
                           BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH;

            var numberOfBarsInput = 0;
            // The bar count is consulted only when no spacing type was read or the type is
            // EXACT_NUMBER. Example: with no type and NumberOfBars 5, the result is SpacingType
            // EXACT_NUMBER and Spacings {5.0}. If EXACT_NUMBER is chosen but no count is given,
            // Spacings keeps whatever the new RebarGroupAttributes holds.
            if (spacingInput == null || definition.SpacingType == BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER)
            {
                if( DA.GetData(ParamInfos.NumberOfBars.Name, ref numberOfBarsInput))
                {
                    definition.SpacingType = BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER;
                    definition.Spacings = new[] { (double)numberOfBarsInput };
                }
                    
            }
            // Every other type takes its values from the spacings list. Example: with no type and
            // no count, spacings {100, 200} give EXACT_SPACINGS with {100, 200}. A single value
            // {150} keeps FLEX_AT_BOTH with {150}, and an empty or missing list sets Spacings to
            // null.
            if (definition.SpacingType != BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER)
            {
                var customSpacings = new List<double>();
                if (!DA.GetDataList(ParamInfos.RebarSpacings.Name, customSpacings) ||
                    !customSpacings.Any())
                {
                    definition.Spacings = null;
                }
                else
                {
                    if (customSpacings.Count > 1) definition.SpacingType = BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_SPACINGS;
                    definition.Spacings = customSpacings.ToArray();
                }
            }

            // Get the ExcludeType

            object excludeInput = null;
            if (!DA.GetData(ParamInfos.RebarExcludeType.Name, ref excludeInput))
                excludeInput = null;
            // Without a convertible exclude input, the stored value is the cast
            // (ExcludeTypeEnum)(-1) rather than a named member.
            definition.ExcludeType = EnumHelpers.ObjectToEnumValue<BaseRebarGroup.ExcludeTypeEnum>(excludeInput) ??
                           (BaseRebarGroup.ExcludeTypeEnum)(-1);

            // Set Message

            var nSpiral = 0;

            // The message shows the spacing type name with the SPACING_TYPE_ and EXACT_SPACE_
            // parts removed before ToTitleCase. A value not defined in the enum shows a
            // placeholder instead.
            var sType = Enum.IsDefined(typeof(BaseRebarGroup.RebarGroupSpacingTypeEnum), definition.SpacingType)
                ? definition.SpacingType.ToString().Replace("SPACING_TYPE_", "").Replace("EXACT_SPACE_","").ToTitleCase()
                : "[Invalid Spacing Type]";
            // The exclude line is appended only when an exclude input was read. A value not
            // defined in ExcludeTypeEnum is shown as a placeholder.
            var eType = excludeInput != null
                ? "\n" + (Enum.IsDefined(typeof(BaseRebarGroup.ExcludeTypeEnum), definition.ExcludeType)
                    ? definition.ExcludeType.ToString().Replace("TYPE_", "").ToTitleCase()
                    : "[Invalid Exclude Type]")
                : "";
            var s = nSpiral == 0 ? "" : "\nSpiral";
            
            Message = sType + eType + s;

            // Set output

            DA.SetData(ParamInfos.RebarGroupAttributes.Name, new RebarGroupAttributesGoo(definition));

        }

        /// <summary>
        /// hidden keeps the component out of the toolbar tabs.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.hidden;


        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;


    }
    


    /// <summary>
    /// Deconstructs a Tekla Structures Component into its Name and Number
    /// </summary> 
    public class DeconstructComponentComponentOLD : DeconstructModelObjectBaseComponent
    {
        public DeconstructComponentComponentOLD()
          : base(ParamInfos.DeconstructComponentComponent) { }

        // ################################ INPUT ######################################

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(
                pManager,
                ParamInfos.TeklaComponent,
                typeof(BaseComponent));

            // The base registration comes after the component input, so that input takes the first
            // index.
            base.RegisterInputParams(pManager);
        }

        // ################################ OUTPUT #####################################

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(
                ParamInfos.ComponentItem.Name,
                ParamInfos.ComponentItem.NickName,
                ParamInfos.ComponentItem.Description,
                GH_ParamAccess.list);
            pManager.AddTextParameter(
                ParamInfos.ComponentDescritpion.Name,
                ParamInfos.ComponentDescritpion.NickName,
                ParamInfos.ComponentDescritpion.Description,
                GH_ParamAccess.list);

            base.RegisterOutputParams(pManager);
        }

        // ################################ SOLVER #####################################

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var iterNo = DA.Iteration;

            // Cast throws an InvalidCastException if any incoming object is not a BaseComponent.
            var components = objects.Cast<BaseComponent>().ToList();

            // Both queries walk the same list in the same order, so the i-th item string and the
            // i-th description belong to the same component. They are evaluated lazily when
            // SetDataList enumerates them.
            var itemNames = from c in components select ComponentHelper.GetComponentString(c);
            var descriptions =
                from c in components select ComponentHelper.GetComponentDescription(c);

            DA.SetDataList(ParamInfos.ComponentItem.Name, itemNames);
            DA.SetDataList(ParamInfos.ComponentDescritpion.Name, descriptions);

        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;
    }




    /// <summary>
    /// Create a Tekla Structures grid system  
    /// </summary> 
    public class CreateGridComponentOLD : CreateModelObjectComponent
    {

        public CreateGridComponentOLD()
          : base(ParamInfos.CreateGridComponent) {}

        // ################################ INPUT ######################################

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter(
                ParamInfos.Points.Name,
                ParamInfos.Points.NickName,
                ParamInfos.Points.Description,
                GH_ParamAccess.tree);
            pManager[pManager.ParamCount-1].Optional = true;
            // Graft mapping puts each incoming point into its own branch before the solver reads
            // the tree.
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Graft;

            base.RegisterInputParams(pManager);
        }

        // ################################ OUTPUT #####################################

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(
                pManager,
                ParamInfos.TeklaGrid);

            base.RegisterOutputParams(pManager);
        }

        // ########################## SOLVER ##################################

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInputs = new SolverInputs(false, false);

            // Get input
            var addZeroLevel = true;

            GH_Structure<GH_Point> pointInputs;
            if (
                !DA.GetDataTree(ParamInfos.Points.Name, out pointInputs) ||
                pointInputs.DataCount == 0)
            {
                solverInputs.EmptyInputs = true;
            }
            // working with copied point instances can lead to unexpected behaviour when trying to detect equal values so we convert back to tekla points
            var pointCollection = pointInputs.Branches.Select(b => (b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)))).ToList();

            // Only the first converted branch is checked. If the tree holds data but that branch
            // is empty, a null first item is reported as an error with EmptyInputs, and anything
            // else as a warning with BadInputs.
            if (pointInputs.DataCount > 0)
                if (!pointCollection.Any() || !pointCollection[0].Any())
                    if (pointInputs.First() == null)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                            ParamInfos.Points.Name + " input is null or invalid.");

                        solverInputs.EmptyInputs = true;
                    }
                    else
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No points in input");

                        solverInputs.BadInputs = true;
                    }

            // Each branch becomes one entry of PointsCollection, and AddZeroLevel is passed as
            // true in every case.
            var gridInputs = new GridSolverInput
            {
                PointsCollection = pointCollection,
                AddZeroLevel = addZeroLevel
            };
            solverInputs.Add(gridInputs);

            return solverInputs;
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;

    }

    #endregion
}
