/*
 * Builds the same three-point rectangle as Component_Rectangle3Pt: C is projected onto the
 * infinite line AB, and the perpendicular offset is added to both corners. The difference is that
 * the closed Polyline itself goes to a curve output, with Polyline.Length as its length. Its
 * hidden exposure keeps it off the toolbar panels.
 */
using Grasshopper.Kernel;
using System;
using System.Drawing;
using Rhino.Geometry;
using CurveComponents.Properties;

namespace CurveComponents
{
    public class Component_Rectangle3Pt_OBSOLETE : GH_Component
    {
        public Component_Rectangle3Pt_OBSOLETE()
            : base("矩形3点", "Rec 3Pt", "从3点创建矩形", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点A", "A", "矩形的第一个角", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "矩形的第二个角", GH_ParamAccess.item);
            pManager.AddPointParameter("点C", "C", "通过与AB相对的矩形边的点", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("Rec", "R", "矩形", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "矩形曲线的长度", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d j = Point3d.Unset;
            Point3d k = Point3d.Unset;
            Point3d l = Point3d.Unset;
            if (!DA.GetData(0, ref j)) return;
            if (!DA.GetData(1, ref k)) return;
            if (!DA.GetData(2, ref l)) return;
            if (!j.IsValid) return;
            if (!k.IsValid) return;
            if (!l.IsValid) return;

            Polyline rectangle = new Polyline(5);
            // Coincident A and B leave no edge to project onto, so C is repeated to keep five
            // vertices.
            if (j.DistanceTo(k) < 1e-64)
            {
                rectangle.Add(j);
                rectangle.Add(k);
                rectangle.Add(l);
                rectangle.Add(l);
                rectangle.Add(j);
                // The Polyline goes straight to the curve output. Length sums its four segments,
                // even in this degenerate case.
                DA.SetData(0, rectangle);
                DA.SetData(1, rectangle.Length);
            }
            else
            {
                Line line = new Line(j, k);
                // Projecting onto the unbounded line keeps the offset perpendicular to AB.
                // Example: A (0,0,0), B (4,0,0), C (1,3,0) gives offset (0,3,0) and length 14.
                Point3d point = line.ClosestPoint(l, false);
                Vector3d vector3d_0 = l - point;
                rectangle.Add(j);
                rectangle.Add(k);
                rectangle.Add(k + vector3d_0);
                rectangle.Add(j + vector3d_0);
                rectangle.Add(j);
                DA.SetData(0, rectangle);
                DA.SetData(1, rectangle.Length);
            }
        }

        public override GH_Exposure Exposure
        {
            // Hidden exposure keeps the component off the toolbar panels.
            get { return GH_Exposure.hidden;}
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{34493EF6-3DFB-47c0-B149-691D02A93588}"); }
        }

        protected override Bitmap Icon
        {
            get
            {
                return Resources.Rectangle3pt_24x24; ;
            }
        }
    }
}
