/*
 * Defines a Grasshopper component that deforms one geometry item out of a rectangular reference
 * box and into a twisted eight-corner target box. SolveInstance reads and checks the three inputs,
 * builds a GH_BoxMorph from the two boxes, and morphs a duplicate, so the input goo itself is not
 * modified by the morph. The nested GH_BoxMorph maps each point in two steps. First it expresses
 * the point as fractions along the reference box's three edges. It then evaluates the target box
 * at those fractions.
 */
using System;

using Rhino.Geometry;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  /// <summary>
  /// Component Box Morph.
  /// <para>Deforms a geometry into a twisted box.</para>
  /// </summary>
  public class Component_BoxMorph : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_BoxMorph class.
    /// </summary>
    public Component_BoxMorph() : base("方盒变形", "变形", "将一个对象变形到扭曲方盒内", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddBoxParameter("引用", "R", "参考方盒", GH_ParamAccess.item);
      Parameter_TwistedBox target_param = new Parameter_TwistedBox();
      // The target is read through Parameter_TwistedBox, so it arrives as a GH_TwistedBox whose
      // eight corners are independent, unlike the rectangular reference box.
      pManager.AddParameter(target_param, "目标", "T", "目标方盒", GH_ParamAccess.item);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry_goo = null;
      Box reference_box = Box.Unset;
      GH_TwistedBox target_box = null;

      // collect data
      if (!DA.GetData(0, ref geometry_goo)) { return; }
      if (!DA.GetData(1, ref reference_box)) { return; }
      if (!DA.GetData(2, ref target_box)) { return; }

      // validate data
      if (!reference_box.IsValid) { return; }
      if (!target_box.IsValid) { return; }
      // A near-zero volume means edge lines of almost no length, and projecting onto them gives no
      // usable coordinates. This case is reported as an error, whereas the invalid-box cases above
      // end the solve silently.
      if (reference_box.Volume < 1e-16) 
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法从退化的方盒进行变形");
        return;
      }

      // evaluate
      GH_BoxMorph morph = new GH_BoxMorph(reference_box, target_box);
      // With PreserveStructure off, curves and surfaces may be refitted rather than only having
      // their control points moved. The Tolerance set below bounds that refit.
      morph.PreserveStructure = false;
      morph.QuickPreview = false;
      morph.Tolerance = GH_Component.DocumentTolerance();

      // transform
      IGH_GeometricGoo duplicate = geometry_goo.DuplicateGeometry();
      // Morph works on the duplicate, and its result replaces the duplicate reference.
      duplicate = duplicate.Morph(morph);

      // output
      DA.SetData(0, duplicate);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }
    public override Guid ComponentGuid
    { get { return new Guid("{D8940FF0-DD4A-4e74-9361-54DF537B50DB}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.BoxMorph_24x24; } }

    #region morphs
    /// <summary>
    /// GH_BoxMorph performs a morph from a reference box 
    /// to a supplied box.  Points are morphed accordingly, 
    /// from the reference box into the target box's geometry.
    /// </summary>
    public class GH_BoxMorph : SpaceMorph
    {
      /// <summary>
      /// These are edge lines from the reference box's (0,0,0) corner to its (1,0,0), (0,1,0) and
      /// (0,0,1) corners. Projecting a point onto them yields its normalized box coordinates.
      /// </summary>
      protected Line ref_x;
      protected Line ref_y;
      protected Line ref_z;
      protected GH_TwistedBox target;

      public GH_BoxMorph(Box reference_box, GH_TwistedBox target_box)
        : base()
      {
        // The constructor throws rather than returning, because a morph without a valid reference
        // has no coordinate frame. SolveInstance screens both conditions before it gets here.
        if (!reference_box.IsValid) { throw new ArgumentNullException("参考方盒不能为空值"); }
        if (target_box == null) { throw new ArgumentNullException("目标方盒不能为空值"); }

        this.ref_x = new Line(reference_box.PointAt(0, 0, 0), reference_box.PointAt(1, 0, 0));
        this.ref_y = new Line(reference_box.PointAt(0, 0, 0), reference_box.PointAt(0, 1, 0));
        this.ref_z = new Line(reference_box.PointAt(0, 0, 0), reference_box.PointAt(0, 0, 1));
        this.target = target_box;
      }

      public override Point3d MorphPoint(Point3d point)
      {
        double x, y, z;
        // The box edges are mutually perpendicular, so each projection gives one coordinate
        // independently. For a 10×10×10 box at the origin, the point (5,2,10) gives x=0.5, y=0.2,
        // z=1. Points outside the box give values below 0 or above 1.
        x = ref_x.ClosestParameter(point);
        y = ref_y.ClosestParameter(point);
        z = ref_z.ClosestParameter(point);

        // The three fractions are evaluated on the twisted target box, which places the point
        // relative to its eight corners.
        return target.PointAt(x, y, z);
      }
    }
    #endregion
  }
}
