/*
 * Writes attribute values onto Tekla connections, details and other components. Each text item is
 * parsed into one attribute set, and sets are matched to components by index. When there are fewer
 * sets than components, the last set is reused. Double, int and string values go through
 * SetAttribute. Position type, detail type and auto-direction are set as properties for
 * connections and details. Each component is then modified inside a solving-started and
 * solving-finished bracket.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Rhino.Geometry;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures;
using Tekla.Structures.Datatype;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;

namespace AllaTo.Components
{
    public class SetComponentAttributeComponent : DeconstructModelObjectBaseComponent
    {
        public SetComponentAttributeComponent() : base(ParamInfos.SetComponentAttributeComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaComponent, typeof(BaseComponent));
            // Each text item is one component's full attribute set, with attributes separated by
            // newlines inside the string.
            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName, ParamInfos.ComponentAttributes.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var _components = objects.Cast<BaseComponent>().ToList();

            var attributesPerComponent = new List<string>();
            DA.GetDataList(ParamInfos.ComponentAttributes.Name, attributesPerComponent);

            // With no attribute text, the method returns before touching any component and no
            // output is written.
            if (attributesPerComponent == null || !attributesPerComponent.Any())
            {
                return;
            }
            var attributesObjList = new List<Attributes>();
            foreach (var attributes in attributesPerComponent)
            {
                Attributes attributesObj = null;
                // Blank strings become null entries, which keep their position in the list but
                // cause that component to be skipped later.
                if (!string.IsNullOrWhiteSpace(attributes))
                {
                    attributesObj = Tools.Attributes.Parse(attributes, false);
                }
                attributesObjList.Add(attributesObj);
            }
            // Surplus sets are only warned about; sets beyond the number of components are never
            // applied.
            if (attributesObjList.Count > objects.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "There are more sets of input attributes than there are input components.\n    If all the input attributes should apply to the same component, they must be in the same text string, separated by newlines (i.e attributes should be grouped as multiline data, NOT as lists).");
            }
            // The finally block ensures SolvingFinished runs even if a SetAttribute or Modify call
            // throws.
            try
            {
                TeklaSolverService.SolvingStarted();
                for (var i = 0; i < objects.Count; i++)
                {
                    var component = _components[i];
                    // Math.Min reuses the last set for any remaining components. For example, 3
                    // components with 2 sets use sets 0, 1 and 1. The early return above
                    // guarantees at least one set.
                    var attributes = attributesObjList[Math.Min(i, attributesObjList.Count - 1)];
                    if(attributes == null)
                    {
                        continue;
                    }
                    foreach (var a in attributes)
                    {
                        // Only double, int and string values are written; values of any other type
                        // are ignored.
                        if (a.Value is double)
                        {
                            component.SetAttribute(a.Key, (double)a.Value);
                        }
                        else if (a.Value is int)
                        {
                            component.SetAttribute(a.Key, (int)a.Value);
                        }
                        else if (a.Value is string)
                        {
                            component.SetAttribute(a.Key, (string)a.Value);
                        }
                    }
                    // Handle special cases
                    if(component is Connection)
                    {
                        ApplyPositionTypeAndDirection(component as Connection, attributes);
                    } else if(component is Detail)
                    {
                        ApplyDetailTypeAndDirection(component as Detail, attributes);
                    }
                    // Modify commits the changed attributes and properties of this component to
                    // the model.
                    component.Modify();
                }
            }
            finally
            {
                TeklaSolverService.SolvingFinished();
            }
        }
        /// <summary>
        /// Casts an int position_type value to PositionTypeEnum. An int zsuunta value switches
        /// auto-direction to come from the attribute file; its number itself is not used.
        /// </summary>
        void ApplyPositionTypeAndDirection(Connection connection, Attributes attributes)
        {
            if (attributes.ContainsKey("position_type") && attributes["position_type"] is int)
                connection.PositionType = (PositionTypeEnum)(int)attributes["position_type"];
            if (attributes.ContainsKey("zsuunta") && attributes["zsuunta"] is int)
                connection.AutoDirectionType = AutoDirectionTypeEnum.AUTODIR_FROM_ATTRIBUTE_FILE;
        }
        /// <summary>
        /// Works like the connection case, and also casts an int detail_type value to
        /// DetailTypeEnum.
        /// </summary>
        void ApplyDetailTypeAndDirection(Detail detail, Attributes attributes)
        {
            if (attributes.ContainsKey("detail_type") && attributes["detail_type"] is int)
                detail.DetailType = (DetailTypeEnum)(int)attributes["detail_type"];
            if (attributes.ContainsKey("position_type") && attributes["position_type"] is int)
                detail.PositionType = (PositionTypeEnum)(int)attributes["position_type"];
            if (attributes.ContainsKey("zsuunta") && attributes["zsuunta"] is int)
                detail.AutoDirectionType = AutoDirectionTypeEnum.AUTODIR_FROM_ATTRIBUTE_FILE;
        }

        public override GH_Exposure Exposure { get => GH_Exposure.secondary; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.IconSetComponentAttribute; }

        }
    }
}
