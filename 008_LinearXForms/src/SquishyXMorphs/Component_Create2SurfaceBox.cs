/*
 * Builds a twisted box spanning two surfaces. The four corners of a UV region on surface A form
 * the bottom face, and the four corners of a UV region on surface B form the top face.
 * SolveInstance reads both surfaces and their 2D intervals, then evaluates each region's corners.
 * It writes them into a GH_TwistedBox in a fixed corner order, so the result can feed a box morph
 * as its target.
 */
using System;

using Rhino.Geometry;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  /// <summary>
  /// Component Create 2 Surface Box.
  /// <para>Creates a twisted box from a 2 surfaces and uv ranges.</para>
  /// </summary>
  public class Component_Create2SurfaceBox : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_Create2SurfaceBox class.
    /// </summary>
    public Component_Create2SurfaceBox()
      : base("混合方盒", "BlendBox", "在两个曲面之间创建一个扭曲方盒", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddSurfaceParameter("A曲面", "Sa", "第一个曲面", GH_ParamAccess.item);
      pManager.AddInterval2DParameter("A区间", "Da", "第一个曲面上的区间", GH_ParamAccess.item);
      pManager.AddSurfaceParameter("B曲面", "Sb", "第二个曲面", GH_ParamAccess.item);
      pManager.AddInterval2DParameter("B区间", "Db", "第二个曲面上的区间", GH_ParamAccess.item);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      Parameter_TwistedBox box_param = new Parameter_TwistedBox();
      pManager.AddParameter(box_param, "扭曲方盒", "B", "产生的混合方盒", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Surface srfa, srfb;
      UVInterval uvra, uvrb;
      srfa = srfb = null;
      uvra = uvrb = new UVInterval(Interval.Unset, Interval.Unset);

      // collect data
      if (!DA.GetData(0, ref srfa)) { return; }
      if (!DA.GetData(1, ref uvra)) { return; }
      if (!DA.GetData(2, ref srfb)) { return; }
      if (!DA.GetData(3, ref uvrb)) { return; }

      // validate data
      if (!uvra.IsValid) { return; }
      if (!uvrb.IsValid) { return; }

      // evalutate
      Point3d pt_n00 = srfa.PointAt(uvra.U.T0, uvra.V.T0);
      Point3d pt_n10 = srfa.PointAt(uvra.U.T1, uvra.V.T0);
      Point3d pt_n11 = srfa.PointAt(uvra.U.T1, uvra.V.T1);
      Point3d pt_n01 = srfa.PointAt(uvra.U.T0, uvra.V.T1);
      // A corner that cannot be evaluated on the surface comes back as an invalid point. Any such
      // corner aborts the solve with an error, since the box would be missing a corner.
      if (!pt_n00.IsValid ||
          !pt_n10.IsValid ||
          !pt_n11.IsValid ||
          !pt_n01.IsValid)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部的区间角都可以求值");
        return;
      }

      // Surface B is evaluated with its own UV range, so the two faces may cover regions of
      // different size. Corners are paired only by index, so differing parameter directions on A
      // and B twist the box.
      Point3d pt_p00 = srfb.PointAt(uvrb.U.T0, uvrb.V.T0);
      Point3d pt_p10 = srfb.PointAt(uvrb.U.T1, uvrb.V.T0);
      Point3d pt_p11 = srfb.PointAt(uvrb.U.T1, uvrb.V.T1);
      Point3d pt_p01 = srfb.PointAt(uvrb.U.T0, uvrb.V.T1);
      if (!pt_p00.IsValid ||
          !pt_p10.IsValid ||
          !pt_p11.IsValid ||
          !pt_p01.IsValid)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部的区间角都可以求值");
        return;
      }

      // output
      GH_TwistedBox gbox = new GH_TwistedBox();
      // Indices 0–3 walk the bottom face in the order (U0,V0), (U1,V0), (U1,V1), (U0,V1), and
      // indices 4–7 repeat that walk on the top face. This matches the unit-box corner labels used
      // by the corner-point box component.
      gbox.Corner(0, pt_n00);
      gbox.Corner(1, pt_n10);
      gbox.Corner(2, pt_n11);
      gbox.Corner(3, pt_n01);
      gbox.Corner(4, pt_p00);
      gbox.Corner(5, pt_p10);
      gbox.Corner(6, pt_p11);
      gbox.Corner(7, pt_p01);

      DA.SetData(0, gbox);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }
    public override Guid ComponentGuid
    { get { return new Guid("{6283FB37-E273-4eb2-8D2A-E347881E3928}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.BlendBox_24x24; } }
  }
}
