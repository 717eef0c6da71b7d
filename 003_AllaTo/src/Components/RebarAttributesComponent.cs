/*
 * Builds one RebarAttributes value from optional inputs and outputs it for the reinforcement
 * components. An input that is not connected is stored as null, or as -1 for Class.
 * CreateReinforcementComponent later replaces these values with its defaults. Size and grade
 * strings are looked up with ReinforcementHelper.GetRebarItem, and a match overrides size, grade
 * and bend radius. An explicit radius list overrides both lookups. Prefix and start number become
 * a NumberingSeries, and a UDA string is parsed, with any parse error stopping the output.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using AllaTo.Properties;
using AllaTo.Catalog;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla; 
using Tekla.Structures.Catalogs;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class RebarAttributesComponent : TeklaComponentBase
    {
        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public RebarAttributesComponent()
            : base(ParamInfos.RebarAttributesComponent)
        {
        }
        #endregion

        #region RegisterInputParams
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Name.Name, ParamInfos.Name.NickName, ParamInfos.Name.Description, GH_ParamAccess.item);

            pManager.AddTextParameter(ParamInfos.RebarSize.Name, ParamInfos.RebarSize.NickName, ParamInfos.RebarSize.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.RebarGrade.Name, ParamInfos.RebarGrade.NickName, ParamInfos.RebarGrade.Description, GH_ParamAccess.item);
            pManager.AddNumberParameter(ParamInfos.RebarRadius.Name, ParamInfos.RebarRadius.NickName, ParamInfos.RebarRadius.Description, GH_ParamAccess.list);
            
            pManager.AddIntegerParameter(ParamInfos.Class.Name, ParamInfos.Class.NickName, ParamInfos.Class.Description, GH_ParamAccess.item);
            
            pManager.AddTextParameter(ParamInfos.RebarPrefix.Name, ParamInfos.RebarPrefix.NickName, ParamInfos.RebarPrefix.Description, GH_ParamAccess.item);
            pManager.AddIntegerParameter(ParamInfos.RebarStartNumber.Name, ParamInfos.RebarStartNumber.NickName, ParamInfos.RebarStartNumber.Description, GH_ParamAccess.item);
            pManager.AddIntegerParameter(ParamInfos.Phase.Name, ParamInfos.Phase.NickName, ParamInfos.Phase.Description, GH_ParamAccess.item);

            pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description, GH_ParamAccess.item);

            // Every input is optional, so the component still produces output with nothing
            // connected, and every field is then unset.
            for (int i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }
        }
        #endregion

        #region SolutionRegisterOutputParams
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new RebarAttributesParam(ParamInfos.RebarAttributes, GH_ParamAccess.item));
        }
        #endregion

        #region Solver Method
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // The values are read straight into the object's members with ref, which C# allows
            // only for fields.
            var attr = new RebarAttributes();
            if (!DA.GetData(ParamInfos.Name.Name, ref attr.Name))
            {
                attr.Name = null;
            }


            if (!DA.GetData(ParamInfos.RebarSize.Name, ref attr.Size))
            {
                attr.Size = null;
            }
            else
            {
                // A size string that matches a rebar item replaces size, grade and radius with
                // that item's values. A string that does not match is kept as typed.
                var rb = ReinforcementHelper.GetRebarItem(attr.Size);
                if (rb != null)
                {
                    attr.Size = rb.Size;
                    attr.Grade = rb.Grade;
                    attr.RadiusValues = new double[] { rb.BendRadius };
                }
            }

            // This branch is skipped only when no grade input exists and the grade is still blank.
            // A grade already filled by the size lookup therefore goes to the else branch and is
            // looked up a second time.
            if (!DA.GetData(ParamInfos.RebarGrade.Name, ref attr.Grade) && string.IsNullOrWhiteSpace(attr.Grade))
            {
                attr.Grade = null;
            }
            else
            {
                var rb = ReinforcementHelper.GetRebarItem(attr.Grade);
                if (rb != null)
                {
                    // An explicit or looked-up size wins over the size from the grade's item; only
                    // a missing size is filled.
                    if (attr.Size == null)
                    {
                        attr.Size = rb.Size;
                    }
                    attr.Grade = rb.Grade;
                    attr.RadiusValues = new double[] { rb.BendRadius };
                }
            }

            var radiusValues = new List<double>();

            // A radius list replaces the lookup radius only when it holds at least one value.
            if (DA.GetDataList(ParamInfos.RebarRadius.Name, radiusValues) && radiusValues.Any())
            {
                attr.RadiusValues = radiusValues.ToArray();
            }

            if(!DA.GetData(ParamInfos.Class.Name, ref attr.Class))
            {
                // -1 marks "not given"; CreateReinforcementComponent replaces any class of 0 or
                // below with its default.
                attr.Class = -1;
            }

            string numberingSeriesPrefix = null;
            int numberingSeriesStart = 0;
            if (!DA.GetData(ParamInfos.RebarPrefix.Name, ref numberingSeriesPrefix))
            {
                numberingSeriesPrefix = null;
            }
            if (!DA.GetData(ParamInfos.RebarStartNumber.Name, ref numberingSeriesStart))
            {
                // int.MinValue marks a missing start number, so it can be told apart from any
                // typed value.
                numberingSeriesStart = int.MinValue;
            }

            // Examples: prefix "B" with no start gives ("B", 1). No prefix with start 5 gives
            // (null, 5). No prefix with start -3 gives no series. Prefix "B" with start -3 gives
            // ("B", -3).
            if (numberingSeriesPrefix == null && numberingSeriesStart < 0)
            {
                attr.NumberingSeries = null;
            }
            else
            {
                attr.NumberingSeries = new NumberingSeries(numberingSeriesPrefix, numberingSeriesStart > int.MinValue ? numberingSeriesStart : 1);
            }

            if(!DA.GetData(ParamInfos.Phase.Name, ref attr.Phase))
            {
                attr.Phase = null;
            }

            var uda = "";
            if (DA.GetData(ParamInfos.UDAInput.Name, ref uda))
            {
                try
                {
                    // When parsing throws, an error is reported and the method returns before
                    // SetData, so no attributes are output.
                    attr.UDAs = Tools.Attributes.Parse(uda, true);
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "UDA parsing error: " + e.Message);
                    return;
                }
            }

            DA.SetData(ParamInfos.RebarAttributes.Name, new RebarAttributesGoo(attr));
        }
        #endregion

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.tertiary; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Resources.IconRebarAttributes; }
        }
    }
}
