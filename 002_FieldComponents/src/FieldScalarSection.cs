/*
 * Colours a field section by strength. Each mesh vertex is evaluated with TensorAt, and the vector
 * length is mapped through a fixed gradient whose grips are spaced in powers of ten. The colours
 * therefore reflect absolute strength, not the range found on this section.
 */
using System;
using System.Drawing;
using Grasshopper.GUI.Gradient;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class FieldScalarSection : AbstractFieldSection
	{
		public FieldScalarSection() : base("标量显示", "FScalar", "显示一个力场截面的标量值")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.FieldStrengthSection_24x24;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{55F9CE6A-490C-4f25-A536-A3D47B794752}");
			}
		}
		protected override void PopulateMesh(GH_Field field, Mesh mesh, IGH_DataAccess DA)
		{
			double[] strengths = new double[mesh.Vertices.Count];
			double min = 1.7976931348623157E+308;
			double max = -1.7976931348623157E+308;
			for (int i = 0; i < mesh.Vertices.Count; i++)
			{
				// NaN marks vertices where the field could not be evaluated. Valid strengths
				// replace it below.
				strengths[i] = double.NaN;
				Point3f point = mesh.Vertices[i];
				Vector3d tensor = field.TensorAt(point);
				if (tensor.IsValid)
				{
					double length = tensor.Length;
					strengths[i] = length;
					min = Math.Min(min, length);
					max = Math.Max(max, length);
				}
			}
			// The grips run from black at 0, through 1E-05 up to 1E6 in steps of ten, and end with
			// white at 1E10. A strength of 0.5 lies between the 0.1 and 1.0 grips, so its colour
			// is blended from those two.
			GH_Gradient gradient = new GH_Gradient();
			gradient.AddGrip(0.0, Color.Black);
			gradient.AddGrip(1E-05, Color.FromArgb(165, 0, 0));
			gradient.AddGrip(0.0001, Color.FromArgb(245, 0, 0));
			gradient.AddGrip(0.001, Color.FromArgb(255, 40, 0));
			gradient.AddGrip(0.01, Color.FromArgb(250, 90, 0));
			gradient.AddGrip(0.1, Color.FromArgb(230, 140, 0));
			gradient.AddGrip(1.0, Color.FromArgb(200, 175, 0));
			gradient.AddGrip(10.0, Color.FromArgb(150, 200, 0));
			gradient.AddGrip(100.0, Color.FromArgb(100, 220, 25));
			gradient.AddGrip(1000.0, Color.FromArgb(45, 240, 110));
			gradient.AddGrip(10000.0, Color.FromArgb(45, 230, 175));
			gradient.AddGrip(100000.0, Color.FromArgb(90, 195, 225));
			gradient.AddGrip(1000000.0, Color.FromArgb(155, 195, 255));
			gradient.AddGrip(10000000000.0, Color.White);
			mesh.VertexColors.CreateMonotoneMesh(gradient.ColourAt(0.5));
			// The strengths array was sized from mesh.Vertices.Count, so index j is the same
			// vertex in both lists.
			for (int j = 0; j < strengths.Length; j++)
			{
				mesh.VertexColors[j] = gradient.ColourAt(strengths[j]);
			}
		}
	}
}
