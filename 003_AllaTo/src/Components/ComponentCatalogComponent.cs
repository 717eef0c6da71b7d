/*
 * Grasshopper component that holds one Tekla catalog component selection and outputs it as text.
 * It has no inputs. The selection lives in _componentItem. PickFromCatalog replaces it, and the
 * double-click attributes call that method. Write and Read save and restore the selection so it
 * survives reopening the file. SolveInstance shows the UI name as the component message and emits
 * the item's string form.
 */
using System;
using Grasshopper.Kernel;
using GH_IO.Serialization;
using AllaTo.Tools;
using Tekla.Structures.Catalogs;
using AllaTo.Catalog;

namespace AllaTo.Components
{
  public class ComponentCatalogComponent : CatalogBaseComponent
  {
    private ComponentItem _componentItem;

    public ComponentCatalogComponent()
      : base(ParamInfos.ComponentCatalogComponent)
    {
      _componentItem = new ComponentItem();
    }

    /// <summary>
    /// Null names are written as empty strings. The type is stored by its enum name under the CType
    /// key so that Read can parse it back.
    /// </summary>
    public override bool Write(GH_IO.Serialization.GH_IWriter writer)
    {
      if (_componentItem != null)
      {
        writer.SetString(ParamInfos.ComponentName.Name, _componentItem.Name ?? "");
        writer.SetInt32(ParamInfos.ComponentNumber.Name, _componentItem.Number);
        writer.SetString("CType", _componentItem.Type.ToString());
        writer.SetString("UIName", _componentItem.UIName ?? "");
      }
      return base.Write(writer);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
      string name = "";
      var number = 0;
      string uiName = "";
      string cType = "";

      if (reader.TryGetString(ParamInfos.ComponentName.Name, ref name))
      {
        _componentItem.Name = name;
      }

      if (reader.TryGetInt32(ParamInfos.ComponentNumber.Name, ref number))
      {
        _componentItem.Number = number;
      }

      // If the file has no CType entry, the type is looked up from the name and number read above.
      // If those keys were missing too, the lookup gets the empty name or zero.
      if (reader.TryGetString("CType", ref cType))
      {
        var componentItemType = EnumHelpers.ObjectToEnumValue<ComponentItem.ComponentTypeEnum>(cType);
        // A CType string that cannot be parsed leaves the type as it was.
        if (componentItemType.HasValue)
        {
          _componentItem.Type = componentItemType.Value;
        }
      }
      else
      {
        _componentItem.Type = ComponentHelper.GetComponentItem(name, number).Type;
      }

      if (reader.TryGetString("UIName", ref uiName))
      {
        _componentItem.UIName = uiName;
      }

      return base.Read(reader);
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddTextParameter(
        ParamInfos.ComponentItem.Name,
        ParamInfos.ComponentItem.NickName,
        ParamInfos.ComponentItem.Description,
        GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      SetMessage(_componentItem.UIName);
      string componentStr = _componentItem.GetComponentItemString();
      DA.SetData(ParamInfos.ComponentItem.Name, componentStr);
    }

    public override void PickFromCatalog()
    {
      ComponentItem pickedComponentItem = Catalogs.PickComponent(_componentItem);

      // A null pick, or one equal to the current item in all four stored fields, changes nothing
      // and does not trigger a recompute.
      if (pickedComponentItem != null)
      {
        if (_componentItem == null ||
            pickedComponentItem.Name != _componentItem.Name ||
            pickedComponentItem.Number != _componentItem.Number ||
            pickedComponentItem.Type != _componentItem.Type ||
            pickedComponentItem.UIName != _componentItem.UIName)
        {
          _componentItem = pickedComponentItem;
          // Expiring the solution makes SolveInstance run again so that the message and output
          // reflect the new selection.
          ExpireSolution(true);
        }
      }
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;

    protected override System.Drawing.Bitmap Icon => Properties.Resources.IconComponentCatalog;
  }
}
