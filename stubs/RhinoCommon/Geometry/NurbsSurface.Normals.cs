// Stand-in for the geometry library: exact NURBS surface normals, also on collapsed edges (a sphere's poles).
using System;

namespace Rhino.Geometry
{
    public partial class NurbsSurface
    {
        // rational partials: S = A/w, Su = (Au - wu S)/w, Suv = (Auv - wuv S - wu Sv - wv Su)/w;
        // where one partial vanishes along a collapsed edge, the normal is the limit through the mixed partial
        public override Vector3d NormalAt(double u, double v)
        {
            Interval a = Domain(0), b = Domain(1); u = RhinoMath.Clamp(u, a.Min, a.Max); v = RhinoMath.Clamp(v, b.Min, b.Max);
            double[] U = Full(KnotsU), V = Full(KnotsV); var A = new Vector3d[4]; var w = new double[4];
            for (int i = 0; i < Points.CountU; i++) for (int j = 0; j < Points.CountV; j++)
            {
                var c = Points.GetControlPoint(i, j); var p = (Vector3d)c.Location * c.Weight;
                for (int k = 0; k < 4; k++)
                {
                    double f = NurbsCurve.Basis(U, i, m_du, u, k & 1) * NurbsCurve.Basis(V, j, m_dv, v, k >> 1);
                    A[k] += p * f; w[k] += c.Weight * f;
                }
            }
            var S = A[0] / w[0]; var Su = (A[1] - w[1] * S) / w[0]; var Sv = (A[2] - w[2] * S) / w[0];
            var n = Vector3d.CrossProduct(Su, Sv); double scale = Math.Max(Su.Length, Sv.Length);
            if (n.Length <= 1e-10 * scale * scale)
            {
                var Suv = (A[3] - w[3] * S - w[1] * Sv - w[2] * Su) / w[0];
                n = Su.Length < Sv.Length ? Vector3d.CrossProduct(Suv, Sv) * (v - b.Min < b.Max - v ? 1 : -1)
                                          : Vector3d.CrossProduct(Su, Suv) * (u - a.Min < a.Max - u ? 1 : -1);
            }
            n.Unitize(); return n;
        }
    }
}
