/*
 * Builds a twisted box directly from eight points, one input per corner, each labelled with the
 * unit-box position it stands for. SolveInstance reads all eight, stops without a message if any
 * is missing or invalid, and stores them as corners 0–7 of a new GH_TwistedBox.
 */
using System;

using Rhino.Geometry;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  /// <summary>
  /// Component Create Twisted Box from Corners.
  /// <para>Creates a twisted box from 8 corners.</para>
  /// </summary>
  public class Component_CreateTwistedBox : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CreateTwistedBox class.
    /// </summary>
    public Component_CreateTwistedBox()
      : base("扭曲方盒", "TBox", "从角创建一个扭曲方盒", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      // Input order fixes corner order. A–D form the bottom face at z=0, going (0,0), (1,0),
      // (1,1), (0,1). E–H repeat that loop at z=1, the same layout the surface-based box builders
      // write.
      pManager.AddPointParameter("角A", "A", "第一个角(0,0,0)", GH_ParamAccess.item);
      pManager.AddPointParameter("角B", "B", "第二个角(1,0,0)", GH_ParamAccess.item);
      pManager.AddPointParameter("角C", "C", "第三个角(1,1,0)", GH_ParamAccess.item);
      pManager.AddPointParameter("角D", "D", "第四个角(0,1,0)", GH_ParamAccess.item);
      pManager.AddPointParameter("角E", "E", "第五个角(0,0,1)", GH_ParamAccess.item);
      pManager.AddPointParameter("角F", "F", "第六个角(1,0,1)", GH_ParamAccess.item);
      pManager.AddPointParameter("角G", "G", "第七个角(1,1,1)", GH_ParamAccess.item);
      pManager.AddPointParameter("角H", "H", "最后一个角(0,1,1)", GH_ParamAccess.item);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      Parameter_TwistedBox box_param = new Parameter_TwistedBox();
      pManager.AddParameter(box_param, "扭曲方盒", "B", "连接全部角的扭曲方盒", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Point3d pt_n00, pt_n10, pt_n11, pt_n01, pt_p00, pt_p10, pt_p11, pt_p01;
      // All eight points start as Point3d.Unset, so any point that GetData does not write fails
      // the IsValid checks below.
      pt_n00 = pt_n10 = pt_n11 = pt_n01 = pt_p00 = pt_p10 = pt_p11 = pt_p01 = Point3d.Unset;

      // collect data
      if (!DA.GetData(0, ref pt_n00)) { return; }
      if (!DA.GetData(1, ref pt_n10)) { return; }
      if (!DA.GetData(2, ref pt_n11)) { return; }
      if (!DA.GetData(3, ref pt_n01)) { return; }
      if (!DA.GetData(4, ref pt_p00)) { return; }
      if (!DA.GetData(5, ref pt_p10)) { return; }
      if (!DA.GetData(6, ref pt_p11)) { return; }
      if (!DA.GetData(7, ref pt_p01)) { return; }

      // validate data
      if (!pt_n00.IsValid) { return; }
      if (!pt_n10.IsValid) { return; }
      if (!pt_n11.IsValid) { return; }
      if (!pt_n01.IsValid) { return; }
      if (!pt_p00.IsValid) { return; }
      if (!pt_p10.IsValid) { return; }
      if (!pt_p11.IsValid) { return; }
      if (!pt_p01.IsValid) { return; }

      // evaluate
      GH_TwistedBox gbox = new GH_TwistedBox();
      // Corner index i receives input i unchanged. No check is made on the shape the points form,
      // so crossed or coplanar corners are passed through as given.
      gbox.Corner(0, pt_n00);
      gbox.Corner(1, pt_n10);
      gbox.Corner(2, pt_n11);
      gbox.Corner(3, pt_n01);
      gbox.Corner(4, pt_p00);
      gbox.Corner(5, pt_p10);
      gbox.Corner(6, pt_p11);
      gbox.Corner(7, pt_p01);

      // output
      DA.SetData(0, gbox);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }
    public override Guid ComponentGuid
    { get { return new Guid("{124DE0F5-65F8-4ae0-8F61-8FB066E2BA02}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.TwistedBoxFromCorners_24x24; } }
  }
}
