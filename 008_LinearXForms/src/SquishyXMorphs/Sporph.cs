/*
 * Flows geometry from a source surface to a target surface with Rhino's SporphSpaceMorph, with
 * each surface oriented at a UV point. All inputs are required. SolveInstance checks that both UV
 * points are valid, builds the morph, and passes it with the rigid flag to the shared helper.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;



namespace SquishyXMorphs
{
    public class Sporph : MorphComponent
{
    public Sporph() : base("沿曲面流动", "沿曲面流动", "将对象从源曲面畸变到目标曲面") {}

    protected override void RegisterInputParams(GH_InputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        PM.AddSurfaceParameter("基准", "S0", "基准曲面", GH_ParamAccess.item);
        PM.AddPointParameter("参数", "P0", "基准曲面上用于定向的U,V参数", GH_ParamAccess.item);
        PM.AddSurfaceParameter("目标", "S1", "目标曲面", GH_ParamAccess.item);
        PM.AddPointParameter("参数", "P1", "目标曲面上用于定向的U,V参数", GH_ParamAccess.item);
        PM.AddBooleanParameter("硬性","R","几何体在变换后不会被畸变", GH_ParamAccess.item ,false);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager PM)
    {
        PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
        // Input 5 is the rigid boolean.
        EnsureRigidInputData(reader, 5);
        return base.Read(reader);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
        Grasshopper.Kernel.Types.IGH_GeometricGoo geometry = null;
        Surface sourceSurface = null;
        Surface targetSurface = null;
        Point3d sourceUV = Point3d.Unset;
        Point3d targetUV = Point3d.Unset;
        bool rigid = false;

        // If any input is missing, the method returns early and no output is set.
        if (!DA.GetData(0, ref geometry)) return;
        if (!DA.GetData(1, ref sourceSurface)) return;
        if (!DA.GetData(2, ref sourceUV)) return;
        if (!DA.GetData(3, ref targetSurface)) return;
        if (!DA.GetData(4, ref targetUV)) return;
        if (!DA.GetData(5, ref rigid)) return;

        // A UV point left at Point3d.Unset stops the solve before the morph is built.
        if (!sourceUV.IsValid) return;
        if (!targetUV.IsValid) return;

        // The X and Y of each point are used as U and V on its own surface; Z is ignored.
        var morph = new Rhino.Geometry.Morphs.SporphSpaceMorph(sourceSurface, targetSurface,
                                                               new Point2d(sourceUV), new Point2d(targetUV))
        { PreserveStructure = false, QuickPreview = false };

        // In rigid mode the geometry is only moved and rotated to where the bounding-box centre
        // lands on the target.
        geometry = SolveInstanceHelper(morph, geometry, rigid);

        DA.SetData(0, geometry);
    }

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.Sporph_24x24;
    public override Guid ComponentGuid => new Guid("{9CACAD37-B09F-4B54-B2B1-1CCDC2E3FFEA}");
}
}
