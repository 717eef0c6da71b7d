/*
 * Samples a field over a rectangle and returns the section as a coloured mesh. SolveInstance reads
 * the field, the rectangle and a sample count. ComputeWH turns that count into a grid of u by v
 * faces shaped like the rectangle, and Mesh.CreateFromPlane builds that grid. The vertex colours
 * are reset to white, and then the subclass's PopulateMesh colours the vertices from the field
 * before the mesh is output.
 */
using System;
using System.Drawing;
using Grasshopper.GUI.Gradient;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public abstract class AbstractFieldSection : GH_Component
	{
		public AbstractFieldSection(string name, string nickname, string description) : base(name, nickname, description, "向量", "力场")
		{
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.quarternary | GH_Exposure.obscure;
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "要求值的力场", GH_ParamAccess.item);
			pManager.AddRectangleParameter("截面", "S", "描述截面的矩形", GH_ParamAccess.item);
			pManager.AddIntegerParameter("采样", "N", "截面采样数指标", GH_ParamAccess.item, 1000);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddMeshParameter("显示", "D", "截面显示网格", GH_ParamAccess.item);
		}
		protected abstract void PopulateMesh(GH_Field field, Mesh mesh, IGH_DataAccess DA);
		/// <summary>
		/// The count is raised to at least 2. A zero-area rectangle gives a 1 by 1 grid, and a zero
		/// width or height gives a one-face strip. For other rectangles, with width 20, height 10
		/// and count 1000: the ratio is 2, side is sqrt(500) ≈ 22.36, u is 44 and v is 22. Since
		/// 968 &lt; 1000 and u is not below v, v grows to 23, which gives 1012 faces. Only this
		/// path clamps each side to 2.
		/// </summary>
		public static void ComputeWH(Rectangle3d rec, int count, out int u, out int v)
		{
			u = 0;
			v = 0;
			count = Math.Max(count, 2);
			double width = Math.Abs(rec.Width);
			double height = Math.Abs(rec.Height);
			if (width == 0.0 && height == 0.0)
			{
				u = 1;
				v = 1;
				return;
			}
			if (width == 0.0)
			{
				u = 1;
				v = count;
				return;
			}
			if (height == 0.0)
			{
				u = count;
				v = 1;
				return;
			}
			double ratio = width / height;
			double side = Math.Sqrt((double)count / ratio);
			u = (int)(side * ratio);
			v = (int)side;
			while (u * v < count)
			{
				if (u < v)
				{
					u++;
				}
				else
				{
					v++;
				}
			}
			u = Math.Max(u, 2);
			v = Math.Max(v, 2);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Field field = null;
			if (!DA.GetData(0, ref field))
			{
				return;
			}
			Rectangle3d section = Rectangle3d.Unset;
			if (!DA.GetData(1, ref section))
			{
				return;
			}
			int count = 0;
			if (!DA.GetData(2, ref count))
			{
				return;
			}
			// There is no return after the error. ComputeWH raises the count to 2, so a mesh is
			// still built and output.
			if (count <= 0)
			{
				base.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须为正");
			}
			int uCount;
			int vCount;
			AbstractFieldSection.ComputeWH(section, count, out uCount, out vCount);
			Mesh mesh = Mesh.CreateFromPlane(section.Plane, section.X, section.Y, uCount, vCount);
			// Every vertex gets a colour entry before PopulateMesh indexes VertexColors by vertex.
			mesh.VertexColors.CreateMonotoneMesh(Color.White);
			this.PopulateMesh(field, mesh, DA);
			DA.SetData(0, mesh);
		}
	}
}
