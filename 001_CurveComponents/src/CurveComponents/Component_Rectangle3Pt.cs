/*
 * Builds a rectangle from two corner points and a third point that sets its width, then outputs it
 * as a Rectangle3d with its circumference. The third point is projected onto the infinite line
 * through the first two. The offset from that projection to the point is added to both corners to
 * form the opposite side.
 */
using System;
using System.Drawing;
using CurveComponents.Properties;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_Rectangle3Pt : GH_Component
    {
        public Component_Rectangle3Pt()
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
            pManager.AddRectangleParameter("矩形", "R", "由A、B和C定义的矩形。", GH_ParamAccess.item);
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
            
            // The fifth vertex repeats the first, closing the polyline before it is turned into a
            // Rectangle3d.
            Polyline rectangle = new Polyline(5);
            Rectangle3d result = Rectangle3d.Unset;
            // When the first two points coincide there is no base edge to project onto, so the
            // polyline simply runs A, B, C, C, A.
            if (j.DistanceTo(k) < 1e-64)
            {
                rectangle.Add(j);
                rectangle.Add(k);
                rectangle.Add(l);
                rectangle.Add(l);
                rectangle.Add(j);
                result = Rectangle3d.CreateFromPolyline(rectangle);
                DA.SetData(0, result);
                DA.SetData(1, result.Circumference);
            }
            else
            {
                Line line = new Line(j, k);
                // Passing false extends the line past its ends, so C may lie beyond A or B.
                // Example: A (0,0,0), B (4,0,0), C (1,3,0) projects to (1,0,0) with offset
                // (0,3,0). The corners are then (0,0,0), (4,0,0), (4,3,0), (0,3,0), and the
                // circumference is 14.
                Point3d point = line.ClosestPoint(l, false);
                Vector3d vector3d_0 = l - point;
                rectangle.Add(j);
                rectangle.Add(k);
                rectangle.Add(k + vector3d_0);
                rectangle.Add(j + vector3d_0);
                rectangle.Add(j);
                result = Rectangle3d.CreateFromPolyline(rectangle);
                DA.SetData(0, result);
                DA.SetData(1, result.Circumference);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{9BC98A1D-2ECC-407e-948A-09A09ED3E69D}"); }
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
