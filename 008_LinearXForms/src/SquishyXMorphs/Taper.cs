/*
 * Tapers geometry along an axis line with Rhino's TaperSpaceMorph, moving it toward or away from
 * the axis between a start radius and an end radius. Flat and infinite options shape the taper.
 * The axis and both radii have no defaults, so they must be supplied before a solve runs. The
 * morph, or a rigid move, is applied through the shared helper.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace SquishyXMorphs
{
    public class Taper : MorphComponent
{
    public Taper() : base("锥状化", "锥状化", "通过远离或者接近轴来畸变对象") {}

    protected override void RegisterInputParams(GH_InputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        PM.AddLineParameter("轴", "X", "锥状化轴", GH_ParamAccess.item);
        PM.AddNumberParameter("开始", "R0", "锥状化轴的起始半径", GH_ParamAccess.item);
        PM.AddNumberParameter("终末", "R1", "锥状化轴的终末半径", GH_ParamAccess.item);
        PM.AddBooleanParameter("平坦", "F", "若true,那么一个单向、一维的锥状化会被创建。", GH_ParamAccess.item, false);
        PM.AddBooleanParameter("无限", "I", "若true，则即使轴较短，畸变也会发生在整个几何体上。若false，则畸变仅作用在轴长上。", GH_ParamAccess.item, false);
        PM.AddBooleanParameter("硬性","R","几何体在变换后不会被畸变", GH_ParamAccess.item, false);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
        // Input 6 is the rigid boolean.
        EnsureRigidInputData(reader, 6);
        return base.Read(reader);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
        Grasshopper.Kernel.Types.IGH_GeometricGoo geometry = null;
        Line axis = Line.Unset;
        double startRad = Rhino.RhinoMath.UnsetValue;
        double endRad = Rhino.RhinoMath.UnsetValue;
        bool flat = false;
        bool infinite = false;
        bool rigid = false;

        // If any input is missing, the method returns early and no output is set.
        if (!DA.GetData(0, ref geometry)) return;
        if (!DA.GetData(1, ref axis)) return;
        if (!DA.GetData(2, ref startRad)) return;
        if (!DA.GetData(3, ref endRad)) return;
        if (!DA.GetData(4, ref flat)) return;
        if (!DA.GetData(5, ref infinite)) return;
        if (!DA.GetData(6, ref rigid)) return;

        // Flat gives a one-directional taper. Infinite applies the taper over the whole geometry
        // rather than only along the axis's length.
        var morph = new Rhino.Geometry.Morphs.TaperSpaceMorph(axis.From, axis.To, startRad, endRad, flat, infinite)
        { PreserveStructure = false, QuickPreview = false };

        // In rigid mode the geometry is only moved and rotated to where the morph takes its
        // bounding-box centre.
        geometry = SolveInstanceHelper(morph, geometry, rigid);

        DA.SetData(0, geometry);
    }

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.TaperMorph_24x24;
    public override Guid ComponentGuid => new Guid("{AD0EE51E-C86F-4668-8DE5-B55B850F6001}");
}
}
