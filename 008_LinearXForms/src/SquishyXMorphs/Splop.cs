/*
 * Wraps geometry onto a surface with Rhino's SplopSpaceMorph. The source plane is mapped to the
 * surface point at the given UV, rotated by an angle, with the scale fixed at 1.0.
 * BeforeSolveInstance reads whether the angle input is set to degrees. SolveInstance then converts
 * the angle to radians before building the morph and hands it to the shared helper.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Rhino.Geometry;

namespace SquishyXMorphs
{
    public class Splop : MorphComponent
{
    public Splop() : base("球形对变", "球形对变", "将几何体包裹到曲面上") {}

    protected override void RegisterInputParams(GH_InputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
        PM.AddPlaneParameter("平面", "P", "畸变的源平面", GH_ParamAccess.item, Plane.WorldXY);
        PM.AddSurfaceParameter("曲面", "S", "要将几何体包裹到其上的曲面", GH_ParamAccess.item);
        PM.AddPointParameter("参数", "uv", "曲面上用于定向的U,V参数", GH_ParamAccess.item);
        PM.AddAngleParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item, 0);
        PM.AddBooleanParameter("硬性","R","几何体在变换后不会被畸变", GH_ParamAccess.item, false);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
        // Input 5 is the rigid boolean.
        EnsureRigidInputData(reader, 5);
        return base.Read(reader);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
    }

    protected override void BeforeSolveInstance()
    {
        // This runs before the solve iterations and caches the angle parameter's degree flag,
        // which SolveInstance reads.
        var angle = Params.Input[4] as Grasshopper.Kernel.Parameters.Param_Number;
        if (angle != null)
            _useDegrees = angle.UseDegrees;
    }

    /// <summary>
    /// True when the angle input (index 4) is set to degrees.
    /// </summary>
    bool _useDegrees;
    protected override void SolveInstance(IGH_DataAccess DA)
    {
        Grasshopper.Kernel.Types.IGH_GeometricGoo geometry = null;
        Plane sourcePlane = Plane.WorldXY;
        Surface surface = null;
        Point3d uv = Point3d.Unset;
        double angle = 0;
        bool rigid = false;

        // If any input is missing, the method returns early and no output is set.
        if (!DA.GetData(0, ref geometry)) return;
        if (!DA.GetData(1, ref sourcePlane)) return;
        if (!DA.GetData(2, ref surface)) return;
        if (!DA.GetData(3, ref uv)) return;
        if (!DA.GetData(4, ref angle)) return;
        if (!DA.GetData(5, ref rigid)) return;

        if (_useDegrees)
            angle = Rhino.RhinoMath.ToRadians(angle);

        // Only X and Y of the uv point are used, as the surface's U and V. QuickPreview off
        // requests the full morph, not a fast approximation.
        var morph = new Rhino.Geometry.Morphs.SplopSpaceMorph(sourcePlane, surface, new Point2d(uv), 1.0, angle)
        { PreserveStructure = false, QuickPreview = false };

        // The rigid flag chooses a rigid move or a real deformation.
        geometry = SolveInstanceHelper(morph, geometry, rigid);

        DA.SetData(0, geometry);
    }

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.SplopMorph_24x24;
    public override Guid ComponentGuid => new Guid("{FF4E6CCD-47BA-4C8C-8287-2A1F2CB1FA5E}");
}
}
