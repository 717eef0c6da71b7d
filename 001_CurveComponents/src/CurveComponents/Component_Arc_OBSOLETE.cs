/*
 * Builds an arc from a base plane, a radius and an angle interval, and outputs the arc together
 * with its length. SolveInstance reads the three inputs in order and stops silently if any is
 * missing or invalid; otherwise both outputs come from the same Arc value.
 */
using System;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_Arc_OBSOLETE : GH_Component
  {
	public Component_Arc_OBSOLETE() : base("Arc [OBSOLETE]", "圆弧", "创建一个由基准平面，半径和角度区间定义的圆弧。", "曲线", "Primitive") { }

	#region Registration

	protected override void RegisterInputParams(GH_InputParamManager pManager)
	{
	  pManager.AddPlaneParameter("平面", "P", "圆弧的基准平面", GH_ParamAccess.item, Plane.WorldXY);
	  pManager.AddNumberParameter("半径", "R", "圆弧的半径", GH_ParamAccess.item, 1.0);
	  pManager.AddIntervalParameter("角度", "A", "圆弧的角度区间", GH_ParamAccess.item, new Interval(0, Math.PI));
	}
	protected override void RegisterOutputParams(GH_OutputParamManager pManager)
	{
	  pManager.AddCurveParameter("圆弧", "A", "产生的圆弧", GH_ParamAccess.item);
	  pManager.AddNumberParameter("长度", "L", "弧长", GH_ParamAccess.item);
	}

	/// <summary>
	/// Hidden exposure keeps the component out of the toolbar panels, while the fixed ComponentGuid
	/// below still identifies it.
	/// </summary>
	public override GH_Exposure Exposure { get { return GH_Exposure.hidden; } }

	public override Guid ComponentGuid
	{
	  get
	  {
		return new Guid("{FD9FE288-A188-4e9b-A464-1148876D18ED}");
	  }
	}

	protected override System.Drawing.Bitmap Icon
	{
	  get { return Properties.Resources.Arc_24x24; }
	}

	#endregion

	protected override void SolveInstance(IGH_DataAccess DA)
	{
	  Plane plane = Plane.Unset;
	  double radius = double.NaN;
	  Interval angle = Interval.Unset;
	  if (!DA.GetData(0, ref plane)) { return; }
	  if (!DA.GetData(1, ref radius)) { return; }
	  if (!DA.GetData(2, ref angle)) { return; }

	  // Each failing check returns without a runtime message, so the outputs are simply left
	  // empty.
	  if (!plane.IsValid) { return; }
	  if (!angle.IsValid) { return; }
	  if (!RhinoMath.IsValidDouble(radius)) { return; }

	  // The interval is read as radians, so the default 0 to π gives a half circle; with the
	  // default radius of 1 its length output is π, about 3.1416.
	  Arc arc = new Arc(new Circle(plane, radius), angle);
	  DA.SetData(0, arc);
	  DA.SetData(1, arc.Length);
	}
  }
}
