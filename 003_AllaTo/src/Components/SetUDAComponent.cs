/*
 * Writes user-defined attributes onto Tekla model objects from text input, with one text item per
 * object. Each non-blank string is parsed into an Attributes set. Object i receives set i, or the
 * last set once the sets run out. Each value is written with the SetUserProperty overload that
 * matches its runtime type.
 */
using Grasshopper.Kernel;
using System.Drawing;
using System.Linq;
using Tes = Tekla.Structures;
using Tesg = Tekla.Structures.Geometry3d;
using Tesm = Tekla.Structures.Model;
using static System.Math;
using System.Collections.Generic;
using AllaTo.Tools;
using System;

namespace AllaTo.Components
{
  public class SetUDAComponent : DeconstructModelObjectBaseComponent
  {
    public SetUDAComponent() : base(ParamInfos.SetUDAComponent) { }

    #region Inputs/Outputs
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject);
      pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description, GH_ParamAccess.list);
      pManager[pManager.ParamCount - 1].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaModelObject);
    }
    #endregion

    #region Solver
    protected override void SolveInstance(IGH_DataAccess DA, IList<Tesm.ModelObject> objects)
    {
      var inputUdas = new List<string>();
      DA.GetDataList(ParamInfos.UDAInput.Name, inputUdas);
      // With no attribute text, nothing is written.
      if (inputUdas == null || !inputUdas.Any())
      {
        return;
      }

      List<Attributes> udaCollections = new List<Attributes>();
      foreach (var udaString in inputUdas)
      {
        Attributes udaCollection = null;
        if (!string.IsNullOrWhiteSpace(udaString))
        {
          // A blank string leaves a null entry so positions stay aligned with objects; the
          // matching object is skipped below.
          udaCollection = Tools.Attributes.Parse(udaString, false);          
        }
        udaCollections.Add(udaCollection);
        
      }

      // Sets beyond objects.Count are never applied; the warning asks for grouping as multiline
      // text instead.
      if (udaCollections.Count > objects.Count)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "There are more sets of input attributes than there are input model objects.\n    If all the input attributes should apply to the same component, they must be in the same text string, separated by newlines (i.e attributes should be grouped as multiline data, NOT as lists).");
      }

      for (int i = 0; i < objects.Count; i++)
      {
        var component = objects[i];
        // The index is clamped to the last set, e.g. three objects and two sets apply sets 0, 1
        // and 1, and a single set applies to every object.
        var attributes = udaCollections[Min(i, udaCollections.Count - 1)];
        if (attributes == null) { continue; }

        // A value that is not a double, int or string matches no branch and is not written.
        foreach (var att in attributes)
        {
          // Define overload resolution according to datatype - otherwise any int will map to a string UDA, regardless of the UDA's datatype
          if (att.Value is double)
          {
            // double is checked first, so a value such as 2.0 is written as a double attribute
            // rather than going to another overload.
            component.SetUserProperty(att.Key, (double)att.Value);
          }
          else if (att.Value is int)
          {
            component.SetUserProperty(att.Key, (int)att.Value);
          }
          else if (att.Value is string)
          {
            component.SetUserProperty(att.Key, (string)att.Value);
          }
        }
      }
    }
    #endregion

    #region Fields
    public override GH_Exposure Exposure { get { return GH_Exposure.secondary; } }
    #endregion

    #region Icon
    protected override System.Drawing.Bitmap Icon => Properties.Resources.IconSetUDA;
    #endregion
  }
}
