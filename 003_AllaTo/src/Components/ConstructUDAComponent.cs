/*
 * Builds attribute collections from parallel lists of names, values and optional target types, and
 * outputs them as a list of Attributes. A menu toggle chooses whether every name/value pair goes
 * into one shared collection or each pair gets its own collection. The toggle is saved with the
 * document through Write and Read and shown in the component message. SolveInstance checks each
 * name and converts each value, either to the requested type or, for strings, by trying int and
 * then double parsing. It then adds the value to the current collection.
 */
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using GH_IO.Serialization;
using Te3d = Tekla.Structures.Geometry3d;
using Tes = Tekla.Structures;
using Tesd = Tekla.Structures.Dialog;
using Tesg = Tekla.Structures.Geometry3d;
using Tesm = Tekla.Structures.Model;
using AllaTo.Tools;
using AllaTo.Types;

namespace AllaTo.Components
{
  public class ConstructUDAComponent : TeklaComponentBase
  {
    #region Additional menu items
    /// <summary>
    /// When true, every pair is added to the first collection; the menu toggles it and it is
    /// persisted under the CombineUDAs name.
    /// </summary>
    bool _combineUDAs;
    /// <summary>
    /// Passed as the enabled flag of the menu item; only the constructor sets it, so the item stays
    /// enabled.
    /// </summary>
    bool _combineUDAsEnabled;


    public ConstructUDAComponent() : base(ParamInfos.ConstructUDAComponent)
    {
      _combineUDAs = true;
      _combineUDAsEnabled = true;      
      // Called here so a newly placed component already shows "Combine".
      SetCombineMessage();
    }


    protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
    {
      base.AppendAdditionalComponentMenuItems(menu);
      GH_DocumentObject.Menu_AppendItem(menu, ParamInfos.CombineUDAs.Name, CombineUDAsMenuItem_Clicked, _combineUDAsEnabled, _combineUDAs).ToolTipText = ParamInfos.CombineUDAs.Description;
    }
    private void CombineUDAsMenuItem_Clicked(object sender, EventArgs e)
    {
      // Recorded before the flag flips so undo restores the previous mode; ExpireSolution then
      // reruns the solver in the new mode.
      RecordUndoEvent(ParamInfos.CombineUDAs.Name + " Changed");
      _combineUDAs = !_combineUDAs;
      SetCombineMessage();
      ExpireSolution(true);
    }


    public override bool Write(GH_IWriter writer)
    {
      writer.SetBoolean(ParamInfos.CombineUDAs.Name, _combineUDAs);
      return base.Write(writer);
    }
    public override bool Read(GH_IReader reader)
    {
      // TryGetBoolean leaves the field unchanged when the key is absent, so such files keep the
      // constructor default of true; the message is then refreshed to match.
      reader.TryGetBoolean(ParamInfos.CombineUDAs.Name, ref _combineUDAs);
      SetCombineMessage();
      return base.Read(reader);
    }


    private void SetCombineMessage()
    {
      Message = _combineUDAs ? "Combine" : "Separate";
    }
    #endregion

    #region Inputs/Outputs
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddTextParameter(ParamInfos.UDAName.Name, ParamInfos.UDAName.NickName, ParamInfos.UDAName.Description, GH_ParamAccess.list);
      pManager.AddGenericParameter(ParamInfos.UDAValue.Name, ParamInfos.UDAValue.NickName, ParamInfos.UDAValue.Description, GH_ParamAccess.list);
      // The Type input defaults to auto, which takes the parse-based conversion branch in
      // SolveInstance.
      pManager.AddParameter(new EnumParam<AttributesReader.AttributeTypeEnum>(ParamInfos.UDAType, GH_ParamAccess.list, AttributesReader.AttributeTypeEnum.auto));
      pManager[pManager.ParamCount - 1].Optional = true;
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddTextParameter(ParamInfos.UDAOutput.Name, ParamInfos.UDAOutput.NickName, ParamInfos.UDAOutput.Description, GH_ParamAccess.list);
    }
    #endregion

    #region Solver
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      List<string> names = new List<string>();
      List<IConvertible> values = new List<IConvertible>();
      List<object> types = new List<object>();

      // Names and values are required; a failed read ends the solve without setting any output.
      if (!DA.GetDataList(ParamInfos.UDAName.Name, names)) { return; }
      if (!DA.GetDataList(ParamInfos.UDAValue.Name, values)) { return; }

      // The Type list is optional, so its result is not checked; an empty list makes every type
      // null below.
      DA.GetDataList(ParamInfos.UDAType.Name, types);

      var outputList = new List<Attributes>();

      // Separate mode with a single name gives one set per value, e.g. names [A] and values [1, 2,
      // 3] give three collections that each hold A. Otherwise there is one iteration per name, so
      // values beyond names.Count are never read.
      var nOutputSets = !_combineUDAs && names.Count == 1 ?  values.Count : names.Count;
      for (int i = 0; i < nOutputSets; i++)
      {
        Attributes collection;
        // In combine mode the first iteration creates the single collection and later iterations
        // reuse it, so the output holds one item.
        if (_combineUDAs && outputList.Any())
        {
          collection = outputList.First();
        }
        else
        {
          collection = new Attributes();
          outputList.Add(collection);
        }        


        string name = names.ElementAtOrLast(i);
        if (string.IsNullOrWhiteSpace(name))
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The name of one UDA is an empty string.");
          // Returning here leaves the output unset, even if earlier pairs were valid.
          return;
        }
        name = name.Trim();


        // The check runs after trimming, so only inner whitespace, as in 'MY NAME', is rejected.
        if (name.Any(char.IsWhiteSpace))
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "UDA name '" + name + "' contains whitespace.");
          return;
        }


        IConvertible value = values.ElementAtOrLast(i);
        object type = types != null && types.Any() ? types.ElementAtOrLast(i) : null;


        object converted;
        // Only an explicit non-auto type takes the ChangeType branch; a null or auto type falls
        // through to parsing.
        if (type != null && EnumHelpers.ObjectToEnumValue<AttributesReader.AttributeTypeEnum>(type) != AttributesReader.AttributeTypeEnum.auto)
        {
          // Convert to designated type
          var tp = EnumHelpers.ObjectToEnumValue<AttributesReader.AttributeTypeEnum>(type);
          var convertType = ExtensionMethods.GetType(tp.ToString());
          if (convertType == null)
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unrecognized value at the Type input. Use string, int or float.");
            return;
          }

          try
          {
            // For int and double targets an empty string is replaced by int.MinValue, which
            // ChangeType then turns into -2147483648 or -2147483648.0. For a string target the
            // empty value passes through unchanged.
            if (value is string && (string)value == "")
            {
              if (convertType == typeof(int))
              {
                value = (IConvertible)int.MinValue;
              }
              else if (convertType == typeof(double))
              {
                value = (IConvertible)int.MinValue;
              }
            }

            converted = Convert.ChangeType(value, convertType);
          }
          catch
          {
            // Any conversion failure, such as 'abc' to int, stops the whole solve.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Can't convert input value '" + value.ToString() + "' of type " + value.GetType().ToShortString() + " to " + convertType.ToShortString());
            return;
          }
        }
        else
        {
          // No type or the auto type was given, so try some basic conversions
          if (value is string)
          {
            // int is tried before double, so '12' becomes int 12 and '1.5' becomes double 1.5.
            // Text that parses as neither stays a string, and non-string inputs are kept as they
            // are.
            int parsedInt;
            if (int.TryParse((string)value, out parsedInt))
            {
              value = parsedInt;
            }
            else
            {
              double parsedDouble;
              if (double.TryParse((string)value, out parsedDouble))
              {
                value = parsedDouble;
              }
            }
          }
          converted = value;
        }


        // Add to UDA collection        
        try
        {
          collection.Add(name, converted);
        }
        catch (ArgumentException)
        {
          // Only the duplicate-key ArgumentException is caught; it is reported, but the loop goes
          // on, so later pairs are still added and the output is still set.
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Attribute '" + name + "' was added more than once to a combined UDA collection. Did you mean to untick the Combine UDAs option?");
        }
      }


      DA.SetDataList(ParamInfos.UDAOutput.Name, outputList);
    }
    #endregion

    #region Fields
    public override GH_Exposure Exposure { get { return GH_Exposure.quarternary; } }
    #endregion

    #region Icon
    protected override System.Drawing.Bitmap Icon => Properties.Resources.IconUDA;
    #endregion
  }
}
