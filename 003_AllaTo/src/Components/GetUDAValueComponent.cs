/*
 * Reads one named attribute from each input model object and outputs the values as a list aligned
 * with the objects. The name is trimmed. An optional type, defaulting to auto, steers how
 * AttributesReader reads the value. When the user-defined attribute lookup on a component object
 * yields null, the component's own attribute of that name is tried next.
 */
using Grasshopper.Kernel;
using System.Collections.Generic;
using System.Drawing;
using Tes = Tekla.Structures;
using Tesg = Tekla.Structures.Geometry3d;
using Tesm = Tekla.Structures.Model;
using System;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;

namespace AllaTo.Components
{
  public class GetUDAValueComponent : DeconstructModelObjectBaseComponent
  {
    public GetUDAValueComponent() : base(ParamInfos.GetUDAValueComponent) { }

    #region Inputs/Outputs
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject);
      pManager.AddTextParameter(ParamInfos.UDAName.Name, ParamInfos.UDAName.NickName, ParamInfos.UDAName.Description, GH_ParamAccess.item);
      pManager.AddParameter(new EnumParam<AttributesReader.AttributeTypeEnum>(ParamInfos.UDAType, GH_ParamAccess.item, AttributesReader.AttributeTypeEnum.auto));
      pManager[pManager.ParamCount - 1].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGenericParameter(ParamInfos.UDAValue.Name, ParamInfos.UDAValue.NickName, ParamInfos.UDAValue.Description, GH_ParamAccess.list);
    }
    #endregion


    #region Solver
    protected override void SolveInstance(IGH_DataAccess DA, IList<Tesm.ModelObject> objects)
    {
      string name = null;
      IConvertible type = null;

      if (!DA.GetData(ParamInfos.UDAName.Name, ref name)) { return; }
      name = name.Trim();
      DA.GetData(ParamInfos.UDAType.Name, ref type);


      // ObjectToEnumValue returns a nullable here; a null result falls back to auto.
      var t = EnumHelpers.ObjectToEnumValue<AttributesReader.AttributeTypeEnum>(type) ?? AttributesReader.AttributeTypeEnum.auto;
      var values = new List<object>();
      foreach (var model in objects)
      {
        var val = AttributesReader.GetUDAValue(model, name, t);

        // Only BaseComponent objects get the second lookup; any other object keeps the null.
        if (val == null && model is Tesm.BaseComponent)
        {
          val = AttributesReader.GetComponentAttributeValue(model as Tesm.BaseComponent, name, t);
        }

        // Null results are still added, so output index i always matches input object i.
        values.Add(val);
      }

      DA.SetDataList(ParamInfos.UDAValue.Name, values);
    }
    #endregion

    #region Fields
    public override GH_Exposure Exposure { get { return GH_Exposure.tertiary; } }
    #endregion

    #region Icon
    protected override System.Drawing.Bitmap Icon => Properties.Resources.IconGetUDAValue;
    #endregion
  }
}
