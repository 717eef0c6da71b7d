/*
 * Two triangle components that each build three lines, from a point on one edge to the opposite
 * corner. Each passes those lines to the inherited TripleMeet, whose result is output as the
 * centre point alongside the three lines. The corners, edges and plane reach each component
 * through SolveTriangle from AbstractTriangle.
 */
using System;


using Grasshopper.Kernel;

using Rhino.Geometry;



namespace XformComponents

{
    /// <summary>
    /// 垂心
    /// </summary>
    public class TriangleOrthocentre : AbstractTriangle

    {
        public TriangleOrthocentre()
         : base("垂心", "OCentre", "从垂线生成三角形的垂心。")

        {
        }
        public override Guid ComponentGuid

        {
            get { return new Guid("{36DD5551-B6BD-4246-BD2F-1FD91EB2F02D}"); }
        }
        protected override System.Drawing.Bitmap Icon

        {
            get { return Properties.Resources.TriangleOrthoCentre_24x24; }
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)

        {
            pManager.AddPointParameter("垂心", "C", "三角形的垂心点", GH_ParamAccess.item);
            pManager.AddLineParameter("AB垂线", "AB", "连接AB边与角C的垂线", GH_ParamAccess.item);
            pManager.AddLineParameter("BC垂线", "BC", "连接BC边与角A的垂线", GH_ParamAccess.item);
            pManager.AddLineParameter("CA垂线", "CA", "连接CA边与角B的垂线", GH_ParamAccess.item);
        }

        protected override void SolveTriangle(IGH_DataAccess DA, Point3d a, Point3d b, Point3d c, Line ab, Line bc, Line ca, Plane plane)

        {
            // Each line runs from the foot of the perpendicular on an edge to the opposite corner.
            // Passing false makes ClosestPoint use the infinite line, so in an obtuse triangle a
            // foot can fall outside its edge, beyond the corner at the obtuse angle.
            var lineab = new Line(ab.ClosestPoint(c, false), c);
            var linebc = new Line(bc.ClosestPoint(a, false), a);
            var lineca = new Line(ca.ClosestPoint(b, false), b);
            // Output order matches RegisterOutputParams: centre first, then the AB, BC and CA
            // lines.
            DA.SetData(0, TripleMeet(lineab, linebc, lineca));
            DA.SetData(1, lineab);
            DA.SetData(2, linebc);
            DA.SetData(3, lineca);
        }
    }
    /// <summary>
    /// 重心
    /// </summary>
    public class TriangleCentroid : AbstractTriangle

    {
        public TriangleCentroid()
         : base("重心", "重心", "从中线生成三角形的重心。")

        {
        }
        public override Guid ComponentGuid

        {
            get { return new Guid("{AFBCBAD4-2A2A-4954-8040-D999E316D2BD}"); }
        }
        protected override System.Drawing.Bitmap Icon

        {
            get { return Properties.Resources.TriangleCentroid_24x24; }
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)

        {
            pManager.AddPointParameter("重心", "C", "三角形的重心点", GH_ParamAccess.item);
            pManager.AddLineParameter("AB中线", "AB", "连接AB边与角C的中线", GH_ParamAccess.item);
            pManager.AddLineParameter("BC中线", "BC", "连接BC边与角A的中线", GH_ParamAccess.item);
            pManager.AddLineParameter("CA中线", "CA", "连CA边与角B的中线", GH_ParamAccess.item);
        }

        protected override void SolveTriangle(IGH_DataAccess DA, Point3d a, Point3d b, Point3d c, Line ab, Line bc, Line ca, Plane plane)

        {
            // PointAt(0.5) is the midpoint of the edge, so each line is a median from the edge
            // midpoint to the opposite corner.
            var lineAB = new Line(ab.PointAt(0.5), c);
            var lineBC = new Line(bc.PointAt(0.5), a);
            var lineCA = new Line(ca.PointAt(0.5), b);
            DA.SetData(0, TripleMeet(lineAB, lineBC, lineCA));
            DA.SetData(1, lineAB);
            DA.SetData(2, lineBC);
            DA.SetData(3, lineCA);
        }
    }
}
