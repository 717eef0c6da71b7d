/*
 * Maps geometry from one box to another: the source box is scaled about its own center so each
 * edge length matches the target's, then the scaled box's plane is carried onto the target's
 * plane. The two steps are stored in order on one compound transform. That transform is output
 * whether or not geometry is supplied, and is then applied to a copy of the optional input
 * geometry.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


using Rhino.Geometry;


namespace LinearXForms
{
    public class Component_BoxMapping : GH_Component
    {
        public Component_BoxMapping()
            : base("方盒映射", "BoxMap", "将几何体从一个方盒变换到另一个", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddBoxParameter("来源", "S", "所映射自的方盒", GH_ParamAccess.item);
            pManager.AddBoxParameter("目标", "T", "所映射至的方盒", GH_ParamAccess.item);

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

            Box source = Box.Unset;
            Box target = Box.Unset;

            // Without both boxes, or if either is invalid, nothing is output and no message is
            // raised.
            if (!DA.GetData(1, ref source)) return;
            if (!DA.GetData(2, ref target)) return;

            if (!source.IsValid) return;
            if (!target.IsValid) return;

            // Any zero edge makes the volume zero and would divide by zero in the edge ratios
            // below.
            if (source.Volume == 0)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "来源方盒不能是退化的");
                return;
            }

            Plane sourcePlane = source.Plane;
            Plane targetPlane = target.Plane;

            // Moving both origins to the centers makes the scale keep the source center fixed, and
            // makes the orientation carry that center onto the target center.
            sourcePlane.Origin = source.Center;
            targetPlane.Origin = target.Center;

            // Example: a source X edge of length 2 and a target X edge of length 6 give 3,
            // stretching the box threefold along its own X axis.
            double edgeRatioXX = target.X.Length / source.X.Length;
            double edgeRatioYY = target.Y.Length / source.Y.Length;
            double edgeRatioZZ = target.Z.Length / source.Z.Length;

            ITransform sourceScaled = new Scale(sourcePlane, edgeRatioXX, edgeRatioYY, edgeRatioZZ);
            ITransform scaledOriented = new Orientation(sourcePlane, targetPlane);

            GH_Transform xform = new GH_Transform();
            xform.CompoundTransforms.Add(sourceScaled);
            xform.CompoundTransforms.Add(scaledOriented);

            // The compound list changed after the transform was built, so the cached combined
            // matrix is reset before Value is read below.
            xform.ClearCaches();

            DA.SetData(1, xform);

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
            get { return new Guid("{8465BCCE-9E0A-4CF4-BBDA-1A7CE5681E10}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.BoxMapping_24x24; }
        }
    }
}
