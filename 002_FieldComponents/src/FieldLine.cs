/*
 * Traces the field line through a start point by numerical integration. The field, start point,
 * step count, accuracy hint and solver index are read in order, and the index 1 to 4 is mapped to
 * a GH_DifferentialSolver. field.SolveSteps returns the sampled points, and they are output as a
 * polyline. A step count of zero or less ends the solve with no message. An unknown solver, or a
 * result with fewer than two points, ends it with an error.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Collections;
using Rhino.Geometry;

namespace FieldComponents
{
	public class FieldLine : GH_Component
	{
		public FieldLine() : base("力场线", "FLine", "计算通过某点的力场线", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.FieldLine_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.tertiary | GH_Exposure.obscure;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{ADD6BE3E-C57F-4740-96E4-5680ABAA9169}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "要求值的力场", GH_ParamAccess.item);
			pManager.AddPointParameter("点", "P", "起始的点", GH_ParamAccess.item);
			pManager.AddIntegerParameter("步长", "N", "采样数", GH_ParamAccess.item, 1000);
			pManager.AddNumberParameter("准确性", "A", "准确性提示(只会被宽松地遵守)", GH_ParamAccess.item, 0.1);
			pManager.AddIntegerParameter("方法", "M", "解算器(1=欧拉,2=RK2,3=RK3,4=RK4)", GH_ParamAccess.item, 3);
			// The as cast guards the named values. Named values let the user pick the solver by
			// name, and each name maps to the integer that the switch below expects.
			Param_Integer param_Integer = pManager[4] as Param_Integer;
			if (param_Integer != null)
			{
				param_Integer.AddNamedValue("欧拉", 1);
				param_Integer.AddNamedValue("龙格 - 库塔二阶", 2);
				param_Integer.AddNamedValue("龙格 - 库塔三阶", 3);
				param_Integer.AddNamedValue("龙格 - 库塔四阶", 4);
			}
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线", "C", "通过P力场线的曲线近似", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Field field = null;
			if (!DA.GetData(0, ref field))
			{
				return;
			}
			Point3d start = Point3d.Origin;
			if (!DA.GetData(1, ref start))
			{
				return;
			}
			int steps = 0;
			if (!DA.GetData(2, ref steps))
			{
				return;
			}
			// A step count of zero or less returns with no runtime message and no output.
			if (steps <= 0)
			{
				return;
			}
			// The accuracy value is passed through without a range check.
			double accuracy = 0.1;
			if (!DA.GetData(3, ref accuracy))
			{
				return;
			}
			int method = 0;
			if (!DA.GetData(4, ref method))
			{
				return;
			}
			GH_DifferentialSolver solver;
			switch (method)
			{
			case 1:
				solver = GH_DifferentialSolver.Euler;
				break;
			case 2:
				solver = GH_DifferentialSolver.RK2;
				break;
			case 3:
				solver = GH_DifferentialSolver.RK3;
				break;
			case 4:
				solver = GH_DifferentialSolver.RK4;
				break;
			// Any other integer, such as 0 or 5, is an error and produces no output.
			default:
				base.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的解算器类型");
				return;
			}
			Point3dList points = field.SolveSteps(start, accuracy, steps, solver);
			// A polyline needs at least two points, so a null result or a single point is treated
			// as a failure to solve.
			if (points == null || points.Count < 2)
			{
				base.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "力场线无法被解算");
				return;
			}
			DA.SetData(0, new Polyline(points));
		}
	}
}
