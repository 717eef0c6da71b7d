using System;
using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
  /// <summary>
  /// Returns a point on a curve at a specified normalized distance.
  /// </summary>
  public class Component_ArcLengthPoint : GH_Component, IGH_InitCodeAware
  {
    #region IGH_InitCodeAware interface

    public void SetInitCode(string code)
    {
      // Init code typed on the canvas goes to the L input, index 1.
      AssignInitCodeToInputParameter(1, code);
    }

    #endregion

    /// <summary>
    /// Initializes a new instance of the Component_ArcLengthPoint class.
    /// </summary>
    public Component_ArcLengthPoint()
      : base("求值长度", "Eval", "在沿曲线长度一定系数处对其求值。长度系数可以用曲线单位或归一化单位来提供。更改[N]参数以在两种模式之间切换。", "曲线", "Analysis")
    {
    }


    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("长度", "L", "要进行曲线求值的长度系数", GH_ParamAccess.item);
      // Defaults to true, so L is read as a fraction of the length unless N is switched off.
      pManager.AddBooleanParameter("归一化", "N", "若True,则长度系数是归一化的(0.0~1.0)", GH_ParamAccess.item, true);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "此指定长度处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("切向", "T", "此指定长度处的切向量", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "此指定长度处的参数", GH_ParamAccess.item);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      
      #region Retreive inputs
      Curve c = null;
      if (!DA.GetData(0, ref c))
        return;


      double l = double.NaN;
      if (!DA.GetData(1, ref l))
        return;
      if (!Rhino.RhinoMath.IsValidDouble(l))
        return;

      bool n = false;
      if (!DA.GetData(2, ref n))
        return;
      #endregion
      #region Calculate normalized length parameter
      double t;

      // Curve units are turned into a fraction of the total length. Length 10 with L = 4 gives
      // 0.4.
      if (n == false) //Length parameter needs converting to normalized.
      {
        double length = c.GetLength();
        // A zero or negative length would divide by zero, so any length factor is mapped to the
        // start of the curve.
        if (length <= 0d)
          l = 0d;
        else
          l /= length;
      }

      // Values within 1e-10 of 0 or 1 are clamped, so rounding in the division above cannot reject
      // an exact endpoint. Anything further out warns and outputs nothing.
      if (l < 0d)
      {
        if (l >= -1e-10)
        {
          l = 0d; //We're zero for all intents and purposes,
        }
        else
        {
          // The message names the mode, because a negative curve-unit length was already divided
          // into a fraction above.
          if (n == true)
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "归一化长度不能小于零。");
          else
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "长度系数不能小于零。");

          return;
        }
      }
      else if (l > 1d)
      {
        // l is above 1 here, so this tests only how far past the end it lies.
        if (l - 1 < 1e-10)
        {
          l = 1d;
        }
        else
        {
          if (n == true)
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "归一化长度不能大于一。");
          else
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "长度系数不能大于此曲线的长度。");
          return;
        }
      }

      t = 0;
      // t receives the curve parameter at fraction l of the length. When that lookup fails,
      // nothing is output.
      if (!c.NormalizedLengthParameter(l, out t))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, string.Format("曲线无法于此处被求值:{0:0.00}", l));
        return;
      }
      #endregion
      #region Solve and print outputs.
      DA.SetData(0, c.PointAt(t));
      DA.SetData(1, c.TangentAt(t));
      // Output t is a domain parameter, not the length fraction.
      DA.SetData(2, t);
      #endregion
    }

    /// <summary>
    /// Gets the exposure of this component.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.quarternary; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{6B021F56-B194-4210-B9A1-6CEF3B7D0848}"); }
    }

    /// <summary>
    /// Gets the icon for this component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.ArcLength_24x24;
      }
    }
  }
}
