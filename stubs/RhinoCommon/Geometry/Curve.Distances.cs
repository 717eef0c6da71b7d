// Stand-in for the geometry library: distances between two curves, and whether a Brep is one untrimmed surface.
using System;
namespace Rhino.Geometry
{
    public abstract partial class Curve
    {
        // samples curve A finely and measures each sample to its closest point on curve B
        public static bool GetDistancesBetweenCurves(Curve curveA, Curve curveB, double tolerance, out double maxDistance, out double maxDistanceParameterA,
            out double maxDistanceParameterB, out double minDistance, out double minDistanceParameterA, out double minDistanceParameterB)
        {
            maxDistance = maxDistanceParameterA = maxDistanceParameterB = minDistanceParameterA = minDistanceParameterB = 0; minDistance = double.MaxValue;
            if (curveA == null || curveB == null) return false;
            int n = Math.Max(64, Math.Min(4096, (int)(curveA.GetLength() / Math.Max(tolerance, 1e-9)) + 1));
            for (int i = 0; i <= n; i++)
            {
                double ta = curveA.Domain.ParameterAt((double)i / n); var p = curveA.PointAt(ta);
                curveB.ClosestPoint(p, out double tb); double d = p.DistanceTo(curveB.PointAt(tb));
                if (d > maxDistance) { maxDistance = d; maxDistanceParameterA = ta; maxDistanceParameterB = tb; }
                if (d < minDistance) { minDistance = d; minDistanceParameterA = ta; minDistanceParameterB = tb; }
            }
            return true;
        }
    }

    public partial class Brep
    {
        public bool IsSurface => m_faces.Count == 1 && m_faces[0].Outline == null;
    }
}
