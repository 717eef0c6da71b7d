/*
 * Solves a right triangle from whichever of its two acute angles and three edge lengths are
 * supplied, with the right angle fixed at π/2. All inputs are optional, and any missing one stays
 * NaN. Errors from Trig's Validate stop the solve; otherwise SolveAll runs and each value is
 * output only where Trig reports it known. Angle inputs are converted to radians when their
 * parameter is set to degrees.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Parameters;
using Rhino;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using XformComponents.Properties;

namespace XformComponents
{
  public class RightTriangleTrig : GH_Component
  {
    /// <summary>
    /// Degree flags of the α and β inputs, cached in BeforeSolveInstance for use in SolveInstance.
    /// </summary>
    bool _alphaDegrees;
    bool _betaDegrees;

    public RightTriangleTrig()
      : base("直角三角学", "RTrig", "直角三角形三角学", "数学", "Trig")
    {
    }

    public override void CreateAttributes()
    {
      m_attributes = new RightTriangleTrigAttributes(this);
    }

    protected override Bitmap Icon => Resources.RightTriangleTrigonometry_24x24;
    public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;

    public override Guid ComponentGuid => new Guid("{E75D4624-8EE2-4067-AC8D-C56BDC901D83}");

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddAngleParameter("α", "α", "(可选)α角度", GH_ParamAccess.item);
      pManager.AddAngleParameter("β", "β", "(可选)β角度", GH_ParamAccess.item);
      pManager.AddNumberParameter("P长", "P", "(可选)P边长", GH_ParamAccess.item);
      pManager.AddNumberParameter("Q长", "Q", "(可选)Q边长", GH_ParamAccess.item);
      pManager.AddNumberParameter("R长", "R", "(可选)R边长", GH_ParamAccess.item);

      for (var i = 0; i < 5; i++)
      {
        pManager[i].MutableNickName = false;
        pManager[i].Optional = true;
      }
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("α", "α", "已计算的α角", GH_ParamAccess.item);
      pManager.AddNumberParameter("β", "β", "已计算的β角", GH_ParamAccess.item);
      pManager.AddNumberParameter("P长", "P", "已计算的P边长", GH_ParamAccess.item);
      pManager.AddNumberParameter("Q长", "Q", "已计算的Q边长", GH_ParamAccess.item);
      pManager.AddNumberParameter("R长", "R", "已计算的R边长", GH_ParamAccess.item);

      for (var i = 0; i < 5; i++)
        pManager[i].MutableNickName = false;
    }

    protected override void BeforeSolveInstance()
    {
      // The casts rely on AddAngleParameter having registered Param_Number inputs.
      _alphaDegrees = ((Param_Number)Params.Input[0]).UseDegrees;
      _betaDegrees = ((Param_Number)Params.Input[1]).UseDegrees;
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var alpha = double.NaN;
      var beta = double.NaN;
      var p = double.NaN;
      var q = double.NaN;
      var r = double.NaN;

      // Only an angle that was supplied is converted, so NaN passes through unchanged.
      if (DA.GetData(0, ref alpha))
        if (_alphaDegrees)
          alpha = RhinoMath.ToRadians(alpha);

      if (DA.GetData(1, ref beta))
        if (_betaDegrees)
          beta = RhinoMath.ToRadians(beta);

      DA.GetData(2, ref p);
      DA.GetData(3, ref q);
      DA.GetData(4, ref r);

      // Trig takes Q before P, and the outputs mirror this: EdgeA goes to the Q output (index 3)
      // and EdgeB to the P output (index 2).
      var trig = new Trig(alpha, beta, RhinoMath.HalfPI, q, p, r);
      var messages = trig.Validate();

      // Every validation message becomes an error and nothing is output. SolveAll runs only when
      // there are no messages.
      if (messages.Length > 0)
      {
        foreach (var message in messages)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, message);

        return;
      }

      trig.SolveAll();

      // Angles are output as Trig holds them, without being converted back to degrees.
      if (trig.IsAlpha)
        DA.SetData(0, trig.Alpha);

      if (trig.IsBeta)
        DA.SetData(1, trig.Beta);

      if (trig.IsEdgeA)
        DA.SetData(3, trig.EdgeA);

      if (trig.IsEdgeB)
        DA.SetData(2, trig.EdgeB);

      if (trig.IsEdgeC)
        DA.SetData(4, trig.EdgeC);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
      var result = base.Read(reader);
      // A fresh instance supplies the current names, nicknames and descriptions, which replace the
      // ones loaded from the file. The input flags are also set again. Its lists are indexed using
      // the loaded counts, so the two layouts are expected to match.
      var obj = new RightTriangleTrig();

      for (var i = 0; i < Params.Input.Count; i++)
      {
        Params.Input[i].Name = obj.Params.Input[i].Name;
        Params.Input[i].NickName = obj.Params.Input[i].NickName;
        Params.Input[i].Description = obj.Params.Input[i].Description;
        Params.Input[i].Optional = true;
        Params.Input[i].MutableNickName = false;
      }

      for (var i = 0; i < Params.Output.Count; i++)
      {
        Params.Output[i].Name = obj.Params.Output[i].Name;
        Params.Output[i].NickName = obj.Params.Output[i].NickName;
        Params.Output[i].Description = obj.Params.Output[i].Description;
      }

      return result;
    }
  }
}
