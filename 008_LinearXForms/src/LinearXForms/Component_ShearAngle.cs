/*
 * Shears geometry by tilting the base plane's Z axis through two angles in radians. It then builds
 * a shear that keeps the plane's X and Y axes and sends Z to the tilted vector, so points on the
 * base plane stay fixed and points above it slide along the tilted direction. The hidden class
 * requires geometry and outputs only the sheared copy. The primary class makes geometry optional
 * and also outputs the shear, wrapped as a generic transform.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


using Rhino;
using Rhino.Geometry;


namespace LinearXForms
{
    /// <summary>
    /// Hidden exposure keeps this off the toolbar while its GUID still identifies it in documents
    /// that use it.
    /// </summary>
    public class Component_ShearAngle_OBSOLETE : GH_Component
    {
        public Component_ShearAngle_OBSOLETE()
            : base("角度切变", "Shear", "基于倾斜角度来切变对象。", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("基准", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("X角度", "Ax", "绕X轴旋转(弧度)", GH_ParamAccess.item);
            pManager.AddNumberParameter("Y角度", "Ay", "绕Y轴旋转(弧度)", GH_ParamAccess.item);
        }


        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已切变之几何体", GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geom = null;
            Plane basePlane = Plane.Unset;
            double angleX = double.NaN;
            double angleY = double.NaN;


            // Geometry is required here, so without it nothing is computed.
            if (!DA.GetData(0, ref geom)) return;
            if (!DA.GetData(1, ref basePlane)) return;
            if (!DA.GetData(2, ref angleX)) return;
            if (!DA.GetData(3, ref angleY)) return;

            if (!basePlane.IsValid) return;
            if (!RhinoMath.IsValidDouble(angleX)) return;
            if (!RhinoMath.IsValidDouble(angleY)) return;


            // The X rotation is applied first and the Y rotation to its result; the two do not
            // commute, so swapping them changes the tilt when both angles are non-zero.
            Vector3d bigZ = basePlane.ZAxis;
            bigZ.Rotate(angleX, basePlane.XAxis);
            bigZ.Rotate(angleY, basePlane.YAxis);

            IGH_GeometricGoo altered = geom.DuplicateGeometry();

            // Example: on World XY with Ax 0 and Ay π/4, Z becomes about (0.707, 0, 0.707), so a
            // point one unit above the plane moves to height 0.707 and shifts 0.707 along X, since
            // the tilted axis stays unit length.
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
            get { return new Guid("{77BFB6A1-0305-4645-B309-CD6DBF1205D7}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ShearAngle_24x24; }
        }
    }



    public class Component_ShearAngle : GH_Component
    {
        public Component_ShearAngle()
            : base("角度切变", "Shear", "基于倾斜角度来切变对象。", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("基准", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("X角度", "Ax", "绕X轴旋转(弧度)", GH_ParamAccess.item);
            pManager.AddNumberParameter("Y角度", "Ay", "绕Y轴旋转(弧度)", GH_ParamAccess.item);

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
            // Geometry is optional here; a missing item leaves geom null, and only the transform
            // is produced.
            DA.GetData(0, ref geom);

            Plane basePlane = Plane.Unset;
            double angleX = double.NaN;
            double angleY = double.NaN;


            
            if (!DA.GetData(1, ref basePlane)) return;
            if (!DA.GetData(2, ref angleX)) return;
            if (!DA.GetData(3, ref angleY)) return;

            if (!basePlane.IsValid) return;
            if (!RhinoMath.IsValidDouble(angleX)) return;
            if (!RhinoMath.IsValidDouble(angleY)) return;


            Vector3d bigZ = basePlane.ZAxis;
            bigZ.Rotate(angleX, basePlane.XAxis);
            bigZ.Rotate(angleY, basePlane.YAxis);

            Transform xform = Transform.Shear(basePlane, basePlane.XAxis, basePlane.YAxis, bigZ);
            // Wraps the raw matrix in a Grasshopper transform object for the X output.
            ITransform tx = new Generic(xform);

            DA.SetData(1, tx);

            // Without geometry the solve stops once the transform is set.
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
            get { return new Guid("{F19EE36C-F21F-4e25-BE4C-4CA4B30EDA0D}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ShearAngle_24x24; }
        }
    }
}
