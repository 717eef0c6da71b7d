/*
 * Builds a twisted box that sits on a UV region of a surface. The region's four corner points form
 * the bottom face. The top face is those same points pushed along the surface normals by the
 * height input. The surface is read as a Brep and only its first face is evaluated. Corners are
 * written in the same index order as the other box builders, so the output can serve as a
 * box-morph target.
 */
using System;

using Rhino;
using Rhino.Geometry;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  /// <summary>
  /// Component Create Surface Box.
  /// <para>Creates a twisted box from a surface and uv range.</para>
  /// </summary>
  public class Component_CreateSurfaceBox : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CreateSurfaceBox class.
    /// </summary>
    public Component_CreateSurfaceBox()
      : base("曲面方盒", "SBox", "在曲面的区间上创建一个扭曲方盒", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddSurfaceParameter("曲面", "S", "基准曲面", GH_ParamAccess.item);
      pManager.AddInterval2DParameter("区间", "D", "曲面区间", GH_ParamAccess.item);
      // Height defaults to 1. Negative values place the top face on the opposite side of the
      // normal. Zero is not rejected and makes the top face coincide with the bottom.
      pManager.AddNumberParameter("高度", "H", "曲面方盒的高", GH_ParamAccess.item, 1);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      Parameter_TwistedBox box_param = new Parameter_TwistedBox();
      pManager.AddParameter(box_param, "扭曲方盒", "B", "产生的曲面方盒", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Brep srf = null;
      UVInterval uvr = new UVInterval(Interval.Unset, Interval.Unset);
      double norm = double.NaN;

      // collect data
      if (!DA.GetData(0, ref srf)) { return; }
      if (!DA.GetData(1, ref uvr)) { return; }
      if (!DA.GetData(2, ref norm)) { return; }

      // validate data
      if (!uvr.IsValid) { return; }
      // RhinoMath.IsValidDouble rejects NaN, infinities and RhinoMath.UnsetValue, so any other
      // height, including zero or a negative value, goes on.
      if (!RhinoMath.IsValidDouble(norm)) { return; }

      // evalutate
      Point3d pt_n00 = srf.Faces[0].PointAt(uvr.U.T0, uvr.V.T0);
      Point3d pt_n10 = srf.Faces[0].PointAt(uvr.U.T1, uvr.V.T0);
      Point3d pt_n11 = srf.Faces[0].PointAt(uvr.U.T1, uvr.V.T1);
      Point3d pt_n01 = srf.Faces[0].PointAt(uvr.U.T0, uvr.V.T1);
      if (!pt_n00.IsValid ||
          !pt_n10.IsValid ||
          !pt_n11.IsValid ||
          !pt_n01.IsValid)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部的区间角都可以求值");
        return;
      }

      // Normals are taken at the same four parameter pairs as the points. Each top corner
      // therefore sits off its own bottom corner along that corner's normal, not along one shared
      // direction.
      Vector3d nor_n00 = srf.Faces[0].NormalAt(uvr.U.T0, uvr.V.T0);
      Vector3d nor_n10 = srf.Faces[0].NormalAt(uvr.U.T1, uvr.V.T0);
      Vector3d nor_n11 = srf.Faces[0].NormalAt(uvr.U.T1, uvr.V.T1);
      Vector3d nor_n01 = srf.Faces[0].NormalAt(uvr.U.T0, uvr.V.T1);
      if (!nor_n00.IsValid ||
          !nor_n10.IsValid ||
          !nor_n11.IsValid ||
          !nor_n01.IsValid)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部的区间法向都可以求值");
        return;
      }

      // compose outputs
      nor_n00 = nor_n00 * norm;
      nor_n10 = nor_n10 * norm;
      nor_n11 = nor_n11 * norm;
      nor_n01 = nor_n01 * norm;

      // output
      GH_TwistedBox gbox = new GH_TwistedBox();
      gbox.Corner(0, pt_n00);
      gbox.Corner(1, pt_n10);
      gbox.Corner(2, pt_n11);
      gbox.Corner(3, pt_n01);
      gbox.Corner(4, pt_n00 + nor_n00);
      gbox.Corner(5, pt_n10 + nor_n10);
      gbox.Corner(6, pt_n11 + nor_n11);
      gbox.Corner(7, pt_n01 + nor_n01);

      DA.SetData(0, gbox);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }
    public override Guid ComponentGuid
    { get { return new Guid("{4F65C681-9331-4818-9D54-6290CAE686C3}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.SurfaceBox_24x24; } }
  }
}
