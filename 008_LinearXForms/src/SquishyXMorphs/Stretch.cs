/*
 * Stretches geometry along a finite axis to a new axis length with Rhino's StretchSpaceMorph, then
 * applies the morph, or a rigid move if the rigid flag is set, through the shared helper.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace SquishyXMorphs
{
    public class Stretch : MorphComponent
{
    public Stretch() : base("延展", "延展", "通过沿有限轴延展来畸变对象") {}

    protected override void RegisterInputParams(GH_InputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        PM.AddLineParameter("轴", "X", "延展轴", GH_ParamAccess.item, new Line(0, 0, 0, 10, 10, 0));
        PM.AddNumberParameter("长度", "L", "新延展轴的长度", GH_ParamAccess.item, 20);
        PM.AddBooleanParameter("硬性","R", "几何体在变换后不会被畸变", GH_ParamAccess.item, false);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
        // Input 3 is the rigid boolean.
        EnsureRigidInputData(reader, 3);
        return base.Read(reader);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
        Grasshopper.Kernel.Types.IGH_GeometricGoo geometry = null;
        Line axis = Line.Unset;
        double amount = Rhino.RhinoMath.UnsetValue;
        bool rigid = false;

        // If any input is missing, the method returns early and no output is set.
        if (!DA.GetData(0, ref geometry)) return;
        if (!DA.GetData(1, ref axis)) return;
        if (!DA.GetData(2, ref amount)) return;
        if (!DA.GetData(3, ref rigid)) return;

        // The axis runs from axis.From to axis.To. By default a line of length about 14.14, from
        // (0,0,0) to (10,10,0), is stretched to a new length of 20.
        var morph = new Rhino.Geometry.Morphs.StretchSpaceMorph(axis.From, axis.To, amount)
        { PreserveStructure = false, QuickPreview = false };

        geometry = SolveInstanceHelper(morph, geometry, rigid);

        DA.SetData(0, geometry);
    }

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.StretchMorph_24x24;
    /// <summary>
    /// This overrides the base exposure, so this component shows as secondary without the obscure
    /// flag.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.secondary;
    public override Guid ComponentGuid => new Guid("{2A27F87C-61C5-47C2-A0B7-7863F31A3594}");
}
}
