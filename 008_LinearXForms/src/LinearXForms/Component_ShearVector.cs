/*
 * Shears geometry so that a grip point, measured from the base plane origin, is carried toward a
 * target point. The vector to the grip is rotated onto the vector to the target, and the base
 * plane's Z axis gets that same rotation. Z is then given a length equal to the ratio of the two
 * distances, and a shear that keeps the plane's X and Y sends Z to this vector. The hidden class
 * needs geometry and outputs only the result; the primary class also outputs the shear as a
 * generic transform.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


using Rhino.Geometry;


namespace LinearXForms
{
    /// <summary>
    /// Hidden from the toolbar; it has no transform output and requires geometry.
    /// </summary>
    public class Component_ShearVector_OBSOLETE : GH_Component
    {
        public Component_ShearVector_OBSOLETE()
            : base("Shear", "Shear", "基于切变向量来切变对象。", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("基准", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddPointParameter("握住", "G", "参考之点", GH_ParamAccess.item, new Point3d(0,0,1));
            pManager.AddPointParameter("目标", "T", "目标之点", GH_ParamAccess.item, new Point3d(0,0,1));
        }


        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已切变之几何体", GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geom = null;
            Plane basePlane = Plane.Unset;
            Point3d gripPoint = Point3d.Unset;
            Point3d targetPoint = Point3d.Unset;


            if (!DA.GetData(0, ref geom)) return;
            if (!DA.GetData(1, ref basePlane)) return;
            if (!DA.GetData(2, ref gripPoint)) return;
            if (!DA.GetData(3, ref targetPoint)) return;

            if (!basePlane.IsValid) return;
            if (!gripPoint.IsValid) return;
            if (!targetPoint.IsValid) return;
            
            // Equal points mean no shear, so the input is passed through untouched.
            if (gripPoint == targetPoint)
            {
                DA.SetData(0, geom);
                return;
            }

            Vector3d a = gripPoint - basePlane.Origin;
            Vector3d b = targetPoint - basePlane.Origin;


            // A grip at the plane origin gives no direction to rotate from and a zero denominator
            // in the scale factor.
            if (a.IsZero) 
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "切变向量是零长度的。变换是无穷的。");
                return;
            }


            // Example on World XY: grip (0,0,1) and target (1,0,1) give a of length 1 and b of
            // length about 1.414, a 45° rotation about Y, and a Z vector of (1,0,1), so the grip
            // lands exactly on the target.
            double scaleFactor = b.Length / a.Length;
            Transform xformRotate = Transform.Rotation(a, b, basePlane.Origin);
            

            Vector3d bigZ = basePlane.ZAxis;
            bigZ.Transform(xformRotate);
            // Unitizing before scaling makes the final length exactly the distance ratio, so
            // points twice as high above the plane move twice as far.
            bigZ.Unitize();
            bigZ *= scaleFactor;



            IGH_GeometricGoo altered = geom.DuplicateGeometry();

            Transform xform = Transform.Shear(basePlane, basePlane.XAxis, basePlane.YAxis, bigZ);
            altered = altered.Transform(xform);

            DA.SetData(0, altered);
        }


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }


        public override Guid ComponentGuid
        {
            get { return new Guid("{3AE3A462-38FB-4d49-9F86-7558DFED7C3E}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ShearVector_24x24; }
        }
    }



    public class Component_ShearVector : GH_Component
    {
        public Component_ShearVector()
            : base("切变", "Shear", "基于切变向量来切变对象。", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("基准", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddPointParameter("握住", "G", "参考之点", GH_ParamAccess.item, new Point3d(0,0,1));
            pManager.AddPointParameter("目标", "T", "目标之点", GH_ParamAccess.item, new Point3d(0,0,1));

            pManager[0].Optional = true;
        }


        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已切变之几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geom = null;
            // Geometry is optional; when it is absent, only the transform is produced.
            DA.GetData(0, ref geom);

            Plane basePlane = Plane.Unset;
            Point3d gripPoint = Point3d.Unset;
            Point3d targetPoint = Point3d.Unset;


            if (!DA.GetData(1, ref basePlane)) return;
            if (!DA.GetData(2, ref gripPoint)) return;
            if (!DA.GetData(3, ref targetPoint)) return;

            if (!basePlane.IsValid) return;
            if (!gripPoint.IsValid) return;
            if (!targetPoint.IsValid) return;
            
            // With equal points the identity is output as the transform, and the geometry,
            // possibly null, is passed through.
            if (gripPoint == targetPoint)
            {
                DA.SetData(0, geom);
                DA.SetData(1, Transform.Identity);
                return;
            }

            Vector3d a = gripPoint - basePlane.Origin;
            Vector3d b = targetPoint - basePlane.Origin;


            if (a.IsZero) 
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "切变向量是零长度的。变换是无穷的。");
                return;
            }


            double scaleFactor = b.Length / a.Length;
            Transform xformRotate = Transform.Rotation(a, b, basePlane.Origin);
            

            Vector3d bigZ = basePlane.ZAxis;
            bigZ.Transform(xformRotate);
            bigZ.Unitize();
            bigZ *= scaleFactor;


            Transform xform = Transform.Shear(basePlane, basePlane.XAxis, basePlane.YAxis, bigZ);
            // The raw matrix is wrapped so the X output carries a Grasshopper transform.
            ITransform tx = new Generic(xform);

            DA.SetData(1, tx);

            if (geom == null) { return; }

            IGH_GeometricGoo altered = geom.DuplicateGeometry();
            altered = altered.Transform(xform);

            DA.SetData(0, altered);
        }


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }


        public override Guid ComponentGuid
        {
            // The GUID identifies this component in saved documents, so it must not change.
            get { return new Guid("{5A27203A-E05F-4eea-B80F-A5F29A00FDF2}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ShearVector_24x24; }
        }
    }
}
