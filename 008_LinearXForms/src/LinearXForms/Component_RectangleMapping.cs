/*
 * Maps geometry from one rectangle to another by scaling about the source rectangle's center to
 * match the target's side lengths, then reorienting the source plane onto the target plane. Both
 * steps form one compound transform, which is output first and then applied to a copy of the
 * optional geometry. Distances along the rectangle normal are left unscaled.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


using Rhino.Geometry;


namespace LinearXForms
{
    public class Component_RectangleMapping : GH_Component
    {
        public Component_RectangleMapping()
            : base("矩形映射", "RecMap", "将几何体从一个矩形变换到另一个", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddRectangleParameter("来源", "S", "所映射自的矩形", GH_ParamAccess.item);
            pManager.AddRectangleParameter("目标", "T", "所映射至的矩形", GH_ParamAccess.item);

            pManager[0].Optional = true;
        }


        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已映射的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geom = null;
            DA.GetData(0, ref geom);

            Rectangle3d source = Rectangle3d.Unset;
            Rectangle3d target = Rectangle3d.Unset;

            if (!DA.GetData(1, ref source)) return;
            if (!DA.GetData(2, ref target)) return;

            if (!source.IsValid) return;
            if (!target.IsValid) return;

            // A zero-area source has a zero-length side, which would make a side ratio divide by
            // zero.
            if (source.Area == 0)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "来源矩形不能是退化的");
                return;
            }

            Plane sourcePlane = source.Plane;
            Plane targetPlane = target.Plane;

            // Centering both planes keeps the source center fixed under the scale and lands it on
            // the target center.
            sourcePlane.Origin = source.Center;
            targetPlane.Origin = target.Center;

            double edgeRatioXX = target.X.Length / source.X.Length;
            double edgeRatioYY = target.Y.Length / source.Y.Length;
            // Rectangles have no depth, so the normal direction keeps a factor of 1, and geometry
            // lying off the source plane keeps its distance from it.
            double edgeRatioZZ = 1.0;

            ITransform sourceScaled = new Scale(sourcePlane, edgeRatioXX, edgeRatioYY, edgeRatioZZ);
            ITransform scaledOriented = new Orientation(sourcePlane, targetPlane);

            GH_Transform xform = new GH_Transform();
            xform.CompoundTransforms.Add(sourceScaled);
            xform.CompoundTransforms.Add(scaledOriented);

            // The compound list was just filled, so the cached matrix is reset before Value is
            // read.
            xform.ClearCaches();

            DA.SetData(1, xform);

            // With no geometry supplied, only the transform output is filled.
            if (geom == null) { return; }

            IGH_GeometricGoo altered = geom.DuplicateGeometry();
            altered = altered.Transform(xform.Value);

            DA.SetData(0, altered);
        }


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }


        public override Guid ComponentGuid
        {
            get { return new Guid("{17D40004-489E-42D9-AD10-857F7B436801}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.RectangleMapping_24x24; }
        }
    }
}
