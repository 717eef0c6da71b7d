/*
 * Fits a curve from pA to pB that leaves pA along tA and arrives at pB along tB, using two
 * tangent-continuous arcs where possible. Solve first handles three kinds of input with a single
 * arc from Component_PolyArc: near-zero tangents, factors outside (0,1), and a lone arc that
 * already meets both tangents. Same-direction tangents go to CreateParallelBiArc. Otherwise a
 * quadratic gives the arcs' control distances, with ToRatio turning the factor into their ratio,
 * and JoinArcs assembles the pieces. A segment returned as Arc.Unset means that piece was not
 * produced.
 */
using Rhino;
using Rhino.Geometry;
using System;

namespace CurveComponents
{
    /// <summary>
    /// BiArc生成
    /// </summary>
    public sealed class BiArc
    {
        /// <summary>
        /// The class exposes only static members, so instances are not needed.
        /// </summary>
        private BiArc()
        {
        }

        /// <summary>
        /// 将控制因子映射为两段圆弧的比值
        /// </summary>
        /// <param name="factor">BiArc中Arc的比值[0~1]</param>
        private static double ToRatio(double factor)
        {
            // The factor is clamped to [0,1] and then mapped to an exponent in [-3,3], so the
            // ratio runs from 0.001 to 1000 on a log scale: 0 gives 0.001, 0.5 gives 1 and 1 gives
            // 1000.
            factor = Math.Max(factor, 0);
            factor = Math.Min(factor, 1);
            factor = -3 + factor * 6;
            return Math.Pow(10, factor);
        }

        /// <summary>
        /// 组合2段圆弧生成polyarc
        /// </summary>
        private static Curve JoinArcs(Arc first, Arc second)
        {
            // A two-part PolyCurve is returned only if both arcs are valid; one valid arc becomes
            // a plain ArcCurve, and null means neither arc exists.
            if (first.IsValid)
            {
                if (second.IsValid)
                {
                    PolyCurve polyCurve = new PolyCurve();
                    polyCurve.Append(first);
                    polyCurve.Append(second);
                    return polyCurve;
                }
                return new ArcCurve(first);
            }
            if (second.IsValid)
            {
                return new ArcCurve(second);
            }
            return null;
        }

        public static bool Solve(Point3d pA, Vector3d tA, Point3d pB, Vector3d tB, out Arc segment0, out Arc segment1, out Curve curve)
        {
            // Factor 0.5 maps to ratio 1, so both control distances are equal.
            return Solve(pA, tA, pB, tB, 0.5, out segment0, out segment1, out curve);
        }

        /// <summary>
        /// 求解BiArc
        /// </summary>
        /// <param name="pA">起点</param>
        /// <param name="tA">起点切线</param>
        /// <param name="pB">终点</param>
        /// <param name="tB">终点切线</param>
        /// <param name="factor">圆弧折点控制因子 0~1</param>
        /// <param name="segment0">求得的圆弧段</param>
        /// <param name="segment1">求得的圆弧段</param>
        public static bool Solve(Point3d pA, Vector3d tA, Point3d pB, Vector3d tB, double factor, out Arc segment0, out Arc segment1,out Curve curve)
        {
            segment0 = Arc.Unset;
            segment1 = Arc.Unset;
            curve = null;

            if (!pA.IsValid || !pB.IsValid || !tA.IsValid || !tB.IsValid)
            {
                return false;
            }
            // A near-zero tangent carries no direction; if one is missing, a single arc is built
            // from the other end's tangent.
            bool tinyA = tA.IsTiny(1E-12);
            bool tinyB = tB.IsTiny(1E-12);
            if (tinyA && tinyB)
            {
                return false;
            }
            // The arc is built backwards from pB along -tB and then reversed so it runs from pA to
            // pB, which leaves segment0 unset.
            if (tinyA || factor <= 0.0)
            {
                segment1 = Component_PolyArc.ARC_SED(pB, pA, -tB);
                curve = Component_PolyArc.Curve_SED(pB, pA, -tB);
                segment1.Reverse();
                curve?.Reverse();
                return curve != null;
            }
            if (tinyB || factor >= 1.0)
            {
                segment0 = Component_PolyArc.ARC_SED(pA, pB, tA);
                curve = Component_PolyArc.Curve_SED(pA, pB, tA);
                return true;
            }
            // The quadratic below needs unit tangents, because tA·tB must be the cosine of the
            // angle between them.
            tA.Unitize();
            tB.Unitize();
            Vector3d chord = pA - pB;
            if (chord.IsTiny(1E-12))
            {
                return false;
            }
            int parallel;
            // IsParallelTo returns 1 for same-direction vectors and -1 for opposite ones. Only the
            // same-direction case goes to CreateParallelBiArc, because there tA·tB = 1 makes quadA
            // zero; opposite tangents stay in the general solution.
            if (tA.EpsilonEquals(tB, 1E-10))
            {
                parallel = 1;
            }
            else
            {
                parallel = tA.IsParallelTo(tB, 1E-06);
            }
            if (parallel == 1)
            {
                return CreateParallelBiArc(pA, pB, tA, factor, out segment0, out segment1, out curve);
            }
            // If the single arc from pA already arrives along tB, it is split by angle instead of
            // being solved. For example, with domain [0, π] and factor 0.25, the segments cover
            // [0, π/4] and [π/4, π].
            Arc arc = Component_PolyArc.ARC_SED(pA, pB, tA);
            if (arc.IsValid)
            {
                Interval angleDomain = arc.AngleDomain;
                Vector3d endTangent = arc.TangentAt(angleDomain.Max);
                if (endTangent.IsParallelTo(tB, 1E-08) == 1)
                {
                    Interval domain0;
                    Interval domain1;

                    // Arc is a struct, so each segment is an independent copy that Trim shortens
                    // separately.
                    segment0 = arc;
                    segment1 = arc;
                    angleDomain = arc.AngleDomain;
                    domain0 = angleDomain.ParameterIntervalAt(new Interval(0,factor));
                    angleDomain = arc.AngleDomain;
                    domain1 = angleDomain.ParameterIntervalAt(new Interval(factor, 1));
                    segment0.Trim(domain0);
                    segment1.Trim(domain1);
                    curve = new ArcCurve(arc);
                    return true;
                }
            }
            // The control points are pA + d1·tA and pB − d2·tB, with d1 = ratio·d2. Requiring
            // their distance to equal d1 + d2 gives quadA·d2² + quadB·d2 + quadC = 0.
            double ratio = ToRatio(factor);
            double quadA = ratio * 2.0 * (tA * tB - 1.0);
            if (Math.Abs(quadA) < 1E-12)
            {
                return false;
            }
            double quadB = chord * 2.0 * (tA * ratio + tB);
            double quadC = chord * chord;
            double discriminant = quadB * quadB - 4.0 * quadA * quadC;
            if (discriminant < 0.0)
            {
                return false;
            }
            // With a zero discriminant rootCount stays 0, so the loop runs once with sign −1 and
            // yields the double root; otherwise sign takes the values −1 and 1.
            int rootCount = 0;
            if (discriminant > 0.0)
            {
                discriminant = Math.Sqrt(discriminant);
                rootCount = 2;
            }
            double inverse = 1.0 / (2.0 * quadA);
            for (int sign = -1; sign < rootCount; sign += 2)
            {
                double root = (0.0 - quadB + sign * discriminant) * inverse;
                if (root > 0.0)
                {
                    // The joint divides the span between the control points in the proportion
                    // d1:d2, which places it at ratio/(1 + ratio) along the line; ratio 1 puts it
                    // at the midpoint.
                    Line line = new Line(pA + tA * root * ratio, pB - tB * root);
                    Point3d joint = line.PointAt(ratio * root / (root + ratio * root));
                    double tolerance = 1E-12;
                    if (joint.DistanceTo(pA) > tolerance && joint.DistanceTo(pB) > tolerance)
                    {
                        segment0 = new Arc(pA, tA, joint);
                        if (!segment0.IsValid)
                        {
                            return false;
                        }
                        // The arc is built from pB along -tB toward the joint and then reversed,
                        // so it runs from the joint to pB.
                        segment1 = new Arc(pB, -tB, joint);
                        segment1.Reverse();
                        if (!segment1.IsValid)
                        {
                            return false;
                        }
                        curve = JoinArcs(segment0, segment1);
                        return true;
                    }
                }
            }
            // When no positive root gives a usable joint, the result falls back to a single curve
            // from pA along tA.
            segment0 = Arc.Unset;
            segment1 = Arc.Unset;
            curve = Component_PolyArc.Curve_SED(pA, pB, tA);
            return curve != null;
        }

        private static bool CreateParallelBiArc(Point3d start, Point3d end, Vector3d tangent, double factor, out Arc segment0, out Arc segment1, out Curve curve)
        {
            Vector3d direction = end - start;
            if (tangent.IsParallelTo(direction, 1E-08) == 1)
            {
                segment0 = Arc.Unset;
                segment1 = Arc.Unset;
                curve = new LineCurve(start, end);
                return true;
            }
            // The factor is used directly as a fraction of the chord, not through ToRatio, and is
            // kept inside (0,1) so that neither arc collapses; 0.5 places the joint at the chord
            // midpoint.
            factor = Math.Max(factor, 1E-08);
            factor = Math.Min(factor, 0.99999999);
            Point3d joint = (1.0 - factor) * start + factor * end;
            segment0 = Component_PolyArc.ARC_SED(start, joint, tangent);
            segment1 = Component_PolyArc.ARC_SED(end, joint, -tangent);
            segment1.Reverse();
            curve = JoinArcs(segment0, segment1);
            return curve != null;
        }
    }
}
