// Stand-in for the geometry library: SpaceMorph, which moves each point of a geometry through MorphPoint.
using System;
namespace Rhino.Geometry
{
    public abstract partial class SpaceMorph
    {
        public abstract Point3d MorphPoint(Point3d point);
        /// <summary>
        /// PreserveStructure, QuickPreview and Tolerance are only stored here, and Morph never
        /// reads them. RhinoCommon's morph uses them to keep structure, take the faster preview
        /// path and set the fitting accuracy.
        /// </summary>
        public bool PreserveStructure { get; set; }
        public bool QuickPreview { get; set; }
        public double Tolerance { get; set; }
        // moves points, vertices and control points; arcs and plane surfaces can't hold a bent shape and fail
        public bool Morph(GeometryBase geometry)
        {
            switch (geometry)
            {
                case Point p: p.Location = MorphPoint(p.Location); return true;
                case LineCurve l: l.Line = new Line(MorphPoint(l.Line.From), MorphPoint(l.Line.To)); return true;
                case PolylineCurve pl: for (int i = 0; i < pl.PointCount; i++) pl.SetPoint(i, MorphPoint(pl.Point(i))); return true;
                case NurbsCurve n: for (int i = 0; i < n.Points.Count; i++) n.Points.SetPoint(i, MorphPoint(n.Points[i].Location), n.Points[i].Weight); return true;
                case PolyCurve pc: { bool ok = true; for (int i = 0; i < pc.SegmentCount; i++) ok &= Morph(pc.SegmentCurve(i)); return ok; }
                case Mesh m: for (int i = 0; i < m.Vertices.Count; i++) m.Vertices.SetVertex(i, MorphPoint(m.Vertices[i])); if (m.Normals.Count > 0) m.Normals.ComputeNormals(); return true;
                case NurbsSurface s:
                    for (int i = 0; i < s.Points.CountU; i++) for (int j = 0; j < s.Points.CountV; j++) { var c = s.Points.GetControlPoint(i, j); s.Points.SetControlPoint(i, j, new ControlPoint(MorphPoint(c.Location), c.Weight)); }
                    return true;
                case Brep b:
                    {
                        bool ok = true;
                        foreach (var f in b.m_faces) ok &= Morph(f.m_srf);
                        foreach (var e in b.m_edges) ok &= Morph(e.m_crv);
                        return ok;
                    }
                default: return false;
            }
        }
        // the origin and two short axis steps go through the morph
        public bool Morph(ref Plane plane)
        {
            double h = 1e-4; var o = MorphPoint(plane.Origin);
            var p = new Plane(o, MorphPoint(plane.Origin + plane.XAxis * h) - o, MorphPoint(plane.Origin + plane.YAxis * h) - o);
            if (!p.IsValid) return false; plane = p; return true;
        }
    }
}
