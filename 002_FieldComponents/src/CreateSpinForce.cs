/*
 * Builds a single-element field from a GH_SpinForce made of a plane, a strength, a radius and a
 * decay. The force is limited to the optional box when that box is valid.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class CreateSpinForce : GH_Component
	{
		public CreateSpinForce() : base("旋转力", "FSpin", "创建一个由旋转力引起的力场", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.SpinForce_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.primary | GH_Exposure.obscure;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{4B59E893-D4EE-4e31-AE24-A489611D1088}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddPlaneParameter("平面", "P", "旋转圆盘的中心和方向", GH_ParamAccess.item, Plane.WorldXY);
			pManager.AddNumberParameter("强度", "S", "旋转力在圆盘中心处的强度", GH_ParamAccess.item, 1.0);
			pManager.AddNumberParameter("半径", "R", "旋转圆盘的半径单元", GH_ParamAccess.item, 5.0);
			pManager.AddNumberParameter("衰减", "D", "旋转力的衰减", GH_ParamAccess.item, 2.0);
			pManager.AddBoxParameter("边界", "B", "(可选)此力场的边界", GH_ParamAccess.item);
			// Hides the viewport preview of the plane input.
			pManager.HideParameter(0);
			// Index 4 is the box input, the only optional one. The other four inputs must supply
			// data or SolveInstance returns early.
			pManager[4].Optional = true;
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "由向量力引起的力场", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Plane plane = Plane.Unset;
			double radius = 0.0;
			double decay = 0.0;
			double strength = 0.0;
			Box box = Box.Unset;
			if (!DA.GetData(0, ref plane))
			{
				return;
			}
			if (!DA.GetData(1, ref strength))
			{
				return;
			}
			if (!DA.GetData(2, ref radius))
			{
				return;
			}
			if (!DA.GetData(3, ref decay))
			{
				return;
			}
			DA.GetData(4, ref box);
			// The plane is the only value validated here. Strength, radius and decay are passed
			// through unchecked, including zero or negative values.
			if (!plane.IsValid)
			{
				return;
			}
			GH_SpinForce spinForce = new GH_SpinForce();
			spinForce.Plane = plane;
			spinForce.Radius = radius;
			spinForce.Strength = strength;
			spinForce.Decay = decay;
			if (box.IsValid)
			{
				spinForce.IsLimited = true;
				spinForce.Limits = box;
			}
			GH_Field field = new GH_Field();
			field.Elements.Add(spinForce);
			DA.SetData(0, field);
		}
	}
}
