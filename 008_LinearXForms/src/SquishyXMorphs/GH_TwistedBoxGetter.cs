/*
 * Lets the user pick the eight corners of a twisted box in a Rhino viewport, one corner per getter
 * instance. The constructor reads how many corners are already known and uses that count to choose
 * the prompt, the base point and a set of guide lines. It registers the prior corners and both
 * ends of each guide as snap points, then hooks mouse-move and dynamic-draw handlers. Each mouse
 * move rebuilds Points as the prior corners plus the cursor point, and dynamic draw renders the
 * guides and the partial wireframe from that list. Callers build a fresh getter per corner and
 * feed Points back into the next one.
 */
using System.Collections.Generic;
using System;
using Rhino.Collections;
using Rhino.Geometry;
using Rhino.Input.Custom;

namespace SquishyXMorphs
{
    public class GH_TwistedBoxGetter : GetPoint
    {
        /// <summary>
        /// Corners fixed before this getter was created; it is never modified here.
        /// </summary>
        protected Point3dList m_original_pts;
        /// <summary>
        /// Prior corners plus the current cursor point, rebuilt on every mouse move and exposed
        /// through Points.
        /// </summary>
        protected Point3dList m_pts;
        /// <summary>
        /// Guide lines for the current step; entries may be null when a plane fit fails, so every
        /// reader skips nulls.
        /// </summary>
        protected List<GH_TwistedBoxGetterGuide> m_guides = new List<GH_TwistedBoxGetterGuide>();

        public GH_TwistedBoxGetter(Point3dList corners)
        {
            this.m_original_pts = corners;
            Plane cplane = Plane.WorldXY;
            // Any exception from the active-view lookup, such as when no view is open, leaves the
            // construction plane as WorldXY.
            try { cplane = Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ConstructionPlane(); }
            catch { }

            int count = this.m_original_pts.Count;
            switch (count)
            {
                case 0:
                    SetCommandPrompt("扭曲方盒的第1个角(-x，-y，-z)");
                    break;
                case 1:
                    SetCommandPrompt("扭曲方盒的第2个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[0], true);
                    // The three axis guides are centred on corner 0 and each is 20 units long,
                    // running from -10 to +10 along one construction-plane axis.
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[0]-cplane.XAxis * 10, cplane.XAxis * 20));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[0]-cplane.YAxis * 10, cplane.YAxis * 20));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[0]-cplane.ZAxis * 10 , cplane.ZAxis * 20));
                    break;
                case 2:
                    SetCommandPrompt("扭曲方盒的第3个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[1], true);
                    // Suggests the third corner at right angles to the first edge, measured from
                    // corner 1.
                    m_guides.Add(GH_TwistedBoxGetterGuide.OrthoGuide(corners[0], corners[1], cplane));
                    break;
                case 3:
                    SetCommandPrompt("扭曲方盒的第4个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[2], true);
                    m_guides.Add(GH_TwistedBoxGetterGuide.OrthoGuide(corners[1], corners[2], cplane));
                    // This guide runs from corner 0 parallel to edge 1→2, so the fourth corner can
                    // close a parallelogram.
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[0], corners[2] - corners[1]));
                    break;
                case 4:
                    SetCommandPrompt("扭曲方盒的第5个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[0], true);
                    // The guide half-length is the mean of the two base edges from corner 0; edges
                    // of 4 and 6 give zrange 5, so the Z guide spans 10 units centred on corner 0.
                    double zrange = 0.5 * ((corners[0].DistanceTo(corners[1])) + (corners[0].DistanceTo(corners[3])));
                    m_guides.Add(GH_TwistedBoxGetterGuide.PerpGuide(corners[0], corners[0], corners[1], corners[2], corners[3]));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[0]-cplane.ZAxis * zrange, cplane.ZAxis * 2.0 * zrange));
                    break;
                case 5:
                    SetCommandPrompt("扭曲方盒的第6个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[4], true);
                    // These two guides cross where corner 5 completes the parallelogram 0-1-5-4:
                    // one runs from corner 4 parallel to edge 0→1, the other from corner 1
                    // parallel to edge 0→4.
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[4], corners[1] - corners[0]));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[1], corners[4] - corners[0]));
                    break;
                case 6:
                    SetCommandPrompt("扭曲方盒的第7个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[5], true);
                    m_guides.Add(GH_TwistedBoxGetterGuide.OrthoGuide(corners[4], corners[5], cplane));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[2], corners[5] - corners[1]));
                    break;
                case 7:
                    SetCommandPrompt("扭曲方盒的最后1个角(-x，-y，-z)");
                    SetBasePoint(this.m_original_pts[6], true);
                    m_guides.Add(GH_TwistedBoxGetterGuide.OrthoGuide(corners[5], corners[6], cplane));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[3], corners[6] - corners[2]));
                    m_guides.Add(GH_TwistedBoxGetterGuide.TangentGuide(corners[4], corners[3] - corners[0]));
                    break;
                // A count of eight or more adds no guides and no base point.
                default:
                    SetCommandPrompt("无效的获得者操作...");
                    break;
            }
            // With this set, pressing Enter returns GetResult.Nothing, which the parameter treats
            // as cancelling the box.
            AcceptNothing(true);

            if (this.m_original_pts.Count > 0)
            {
                foreach (Point3d p in this.m_original_pts)
                    AddSnapPoint(p);
            }

            foreach (GH_TwistedBoxGetterGuide g in m_guides)
            {
                if (g != null)
                {
                    AddSnapPoint(g.A);
                    AddSnapPoint(g.B);
                }
            }

            this.MouseMove += new EventHandler<GetPointMouseEventArgs>(OnMouseMove);
            this.DynamicDraw += new EventHandler<GetPointDrawEventArgs>(OnDynamicDraw);
        }

        private void OnMouseMove(object sender, GetPointMouseEventArgs e)
        {
            // A new list is built on every move so that the stored prior corners are never changed
            // by the cursor point.
            m_pts = new Point3dList();
            m_pts.AddRange(this.m_original_pts);
            m_pts.Add(e.Point);
        }

        /// <summary>
        /// Stores a guide segment A→B, plus L0/L1, which is the same segment scaled by 2 about its
        /// midpoint. For A=(0,0,0) and B=(10,0,0), L0=(-5,0,0) and L1=(15,0,0).
        /// </summary>
        protected class GH_TwistedBoxGetterGuide
        {
            public Point3d A;
            public Point3d B;
            public Point3d L0;
            public Point3d L1;
            public GH_TwistedBoxGetterGuide(Point3d pt_A, Point3d pt_B)
            {
                Line line = new Line(pt_A, pt_B);
                A = pt_A;
                B = pt_B;

                Transform xform = Transform.Scale(line.PointAt(0.5), 2.0);
                line.Transform(xform);
                L0 = line.From;
                L1 = line.To;
            }

            /// <summary>
            /// Builds a line through the anchor along the normal of a plane fitted to the points.
            /// It extends each way by the largest bounding-box extent of those points, and returns
            /// null when the fit fails.
            /// </summary>
            public static GH_TwistedBoxGetterGuide PerpGuide(Point3d anchor, params Point3d[] points)
            {
                Point3dList list = new Point3dList(points);
                Plane plane; PlaneFitResult fit = Plane.FitPlaneToPoints(list, out plane);
                if (fit == PlaneFitResult.Failure)
                    return null;

                BoundingBox bbox = list.BoundingBox;
                Vector3d bbvec = bbox.Max - bbox.Min;

                return new GH_TwistedBoxGetterGuide(anchor - plane.ZAxis * bbvec.MaximumCoordinate, anchor + plane.ZAxis * bbvec.MaximumCoordinate);

            }

            /// <summary>
            /// Builds a segment from seg1 that is perpendicular to both seg0→seg1 and the plane
            /// normal, with the same length as the edge. For example, seg0=(0,0,0), seg1=(10,0,0)
            /// and WorldXY give a segment from (10,0,0) to (10,10,0).
            /// </summary>
            public static GH_TwistedBoxGetterGuide OrthoGuide(Point3d seg0, Point3d seg1, Plane plane)
            {
                if (!plane.IsValid)
                    plane = Plane.WorldXY;

                Vector3d dir = seg0 - seg1;
                Vector3d tan = plane.ZAxis;

                int result = dir.IsParallelTo(tan, 0.0001);
                // A nonzero result means the vectors are parallel or antiparallel, and the cross
                // product would then vanish, so the plane X axis is used instead.
                if (result != 0) tan = plane.XAxis;

                Vector3d ortho = Vector3d.CrossProduct(dir, tan);
                ortho.Unitize();
                ortho *= dir.Length;

                return new GH_TwistedBoxGetterGuide(seg1, seg1 + ortho);
            }

            public static GH_TwistedBoxGetterGuide TangentGuide(Point3d anchor, Vector3d tangent)
            {
                return new GH_TwistedBoxGetterGuide(anchor, anchor + tangent);
            }
        }

        public Point3dList Points
        {
            get { return this.m_pts; }
        }

        /// <summary>
        /// Draws each guide as solid extensions outside A–B and a dotted span between them. The
        /// wireframe uses corner order 0-1-2-3 as the first face loop, with 4-5-6-7 joined to
        /// 0-1-2-3 in turn. Each edge appears once both of its corners exist in the list.
        /// </summary>
        private void OnDynamicDraw(object sender, GetPointDrawEventArgs e)
        {
            //draw guides and constraint geometry
            foreach (GH_TwistedBoxGetterGuide g in m_guides)
            {
                if (g != null)
                {
                    e.Display.DrawLine(g.L0, g.A, System.Drawing.Color.DarkBlue);
                    e.Display.DrawLine(g.L1, g.B, System.Drawing.Color.DarkBlue);
                    e.Display.DrawDottedLine(g.A, g.B, System.Drawing.Color.DarkBlue);
                    e.Display.DrawPoint(g.A, System.Drawing.Color.DarkBlue);
                    e.Display.DrawPoint(g.B, System.Drawing.Color.DarkBlue);
                }
            }
            foreach (Point3d p in this.m_original_pts)
            {
                e.Display.DrawPoint(p, System.Drawing.Color.DarkBlue);
            }

            // draw twisted cube wire
            if (this.m_pts.Count >= 2)
                e.Display.DrawLine(this.m_pts[0], this.m_pts[1], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 3)
                e.Display.DrawLine(this.m_pts[1], this.m_pts[2], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 4)
                e.Display.DrawLine(this.m_pts[2], this.m_pts[3], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 4)
                e.Display.DrawLine(this.m_pts[0], this.m_pts[3], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 5)
                e.Display.DrawLine(this.m_pts[0], this.m_pts[4], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 6)
                e.Display.DrawLine(this.m_pts[4], this.m_pts[5], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 6)
                e.Display.DrawLine(this.m_pts[1], this.m_pts[5], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 7)
                e.Display.DrawLine(this.m_pts[5], this.m_pts[6], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 7)
                e.Display.DrawLine(this.m_pts[2], this.m_pts[6], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 8)
                e.Display.DrawLine(this.m_pts[6], this.m_pts[7], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 8)
                e.Display.DrawLine(this.m_pts[3], this.m_pts[7], System.Drawing.Color.DarkBlue);
            if (this.m_pts.Count >= 8)
                e.Display.DrawLine(this.m_pts[4], this.m_pts[7], System.Drawing.Color.DarkBlue);
        }
    }
}
