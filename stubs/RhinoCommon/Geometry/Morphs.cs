// Stand-in for the geometry library's morphs (Rhino.Geometry.Morphs): each maps a point by a short formula.
using System;
namespace Rhino.Geometry.Morphs
{
    static class Axis
    {
        // parameter of p along from-to (0 at from, 1 at to), clamped unless infinite
        internal static double At(Line axis, Point3d p, bool infinite)
        {
            double t = axis.ClosestParameter(p);
            return infinite ? t : Math.Max(0, Math.Min(1, t));
        }
    }

    /// <summary>Turns points about the axis by the angle times their parameter along it.</summary>
    public partial class TwistSpaceMorph : SpaceMorph
    {
        public Line TwistAxis { get; set; }
        public double TwistAngleRadians { get; set; }
        public bool InfiniteTwist { get; set; }
        public override Point3d MorphPoint(Point3d point)
        {
            var q = point;
            q.Transform(Transform.Rotation(Axis.At(TwistAxis, point, InfiniteTwist) * TwistAngleRadians, TwistAxis.Direction, TwistAxis.From));
            return q;
        }
    }

    /// <summary>Scales the distance from the axis from 1 at the start to r1/r0 at the end (flat: along one direction only).</summary>
    public partial class TaperSpaceMorph : SpaceMorph
    {
        readonly Line _axis; readonly double _r0, _r1; readonly bool _flat, _infinite;
        public TaperSpaceMorph(Point3d start, Point3d end, double startRadius, double endRadius, bool bFlat, bool infiniteTaper)
        { _axis = new Line(start, end); _r0 = startRadius; _r1 = endRadius; _flat = bFlat; _infinite = infiniteTaper; }
        public override Point3d MorphPoint(Point3d point)
        {
            double t = Axis.At(_axis, point, _infinite), s = _r0 == 0 ? 1 : (_r0 + t * (_r1 - _r0)) / _r0;
            var frame = new Plane(_axis.From, _axis.Direction);
            frame.RemapToPlaneSpace(point, out Point3d local);
            return frame.PointAt(local.X * s, _flat ? local.Y : local.Y * s, local.Z);
        }
    }

    /// <summary>Stretches along the axis so that its length becomes the given length.</summary>
    public partial class StretchSpaceMorph : SpaceMorph
    {
        readonly Line _axis; readonly double _k;
        public StretchSpaceMorph(Point3d start, Point3d end, double length) { _axis = new Line(start, end); _k = length / _axis.Length; }
        public override Point3d MorphPoint(Point3d point) => point + _axis.Direction * (_axis.ClosestParameter(point) * (_k - 1));
    }

    /// <summary>Turns points about the plane normal: the full angle inside radius 0, none beyond radius 1, linear between.</summary>
    public partial class MaelstromSpaceMorph : SpaceMorph
    {
        readonly Plane _plane; readonly double _r0, _r1, _angle;
        public MaelstromSpaceMorph(Plane plane, double radius0, double radius1, double angle) { _plane = plane; _r0 = radius0; _r1 = radius1; _angle = angle; }
        public override Point3d MorphPoint(Point3d point)
        {
            _plane.RemapToPlaneSpace(point, out Point3d l);
            double d = Math.Sqrt(l.X * l.X + l.Y * l.Y), lo = Math.Min(_r0, _r1), hi = Math.Max(_r0, _r1);
            double f = d <= lo ? 1 : d >= hi ? 0 : (hi - d) / (hi - lo);
            var q = point; q.Transform(Transform.Rotation(f * _angle, _plane.ZAxis, _plane.Origin)); return q;
        }
    }

    /// <summary>Carries a point from the frame of the base curve at its closest point to the frame of the target curve at the same (normalized) length.</summary>
    public partial class FlowSpaceMorph : SpaceMorph
    {
        readonly Curve _c0, _c1; readonly bool _stretch;
        public FlowSpaceMorph(Curve curve0, Curve curve1, bool reverseCurve0, bool reverseCurve1, bool preventStretching)
        {
            _c0 = curve0.DuplicateCurve(); _c1 = curve1.DuplicateCurve(); _stretch = !preventStretching;
            if (reverseCurve0) _c0.Reverse();
            if (reverseCurve1) _c1.Reverse();
        }
        public override Point3d MorphPoint(Point3d point)
        {
            if (!_c0.ClosestPoint(point, out double t0) || !_c0.PerpendicularFrameAt(t0, out Plane f0)) return point;
            double s = _c0.GetLength(new Interval(_c0.Domain.T0, t0)), l0 = _c0.GetLength();
            if (!(_stretch ? _c1.NormalizedLengthParameter(l0 > 0 ? s / l0 : 0, out double t1) : _c1.LengthParameter(s, out t1))) return point;
            if (!_c1.PerpendicularFrameAt(t1, out Plane f1)) return point;
            f0.RemapToPlaneSpace(point, out Point3d l);
            return f1.PointAt(l.X, l.Y, l.Z);
        }
    }

    /// <summary>Lays the plane onto the surface at the given parameters: plane x, y (turned and scaled) become surface parameters, z the distance along the normal.</summary>
    public partial class SplopSpaceMorph : SpaceMorph
    {
        readonly Plane _plane; readonly Surface _srf; readonly Point2d _uv; readonly double _scale, _angle;
        public SplopSpaceMorph(Plane plane, Surface surface, Point2d surfaceParam, double scale, double angle)
        { _plane = plane; _srf = surface; _uv = surfaceParam; _scale = scale; _angle = angle; }
        public override Point3d MorphPoint(Point3d point)
        {
            _plane.RemapToPlaneSpace(point, out Point3d l);
            double c = Math.Cos(_angle), s = Math.Sin(_angle), u = _uv.X + _scale * (c * l.X - s * l.Y), v = _uv.Y + _scale * (s * l.X + c * l.Y);
            return _srf.PointAt(u, v) + _srf.NormalAt(u, v) * (_scale * l.Z);
        }
    }

    /// <summary>Carries a point from the source surface (parameters relative to its orientation point, height along the normal) to the target surface.</summary>
    public partial class SporphSpaceMorph : SpaceMorph
    {
        readonly Surface _s0, _s1; readonly Point2d _uv0, _uv1;
        public SporphSpaceMorph(Surface surface0, Surface surface1, Point2d surface0Param, Point2d surface1Param)
        { _s0 = surface0; _s1 = surface1; _uv0 = surface0Param; _uv1 = surface1Param; }
        public override Point3d MorphPoint(Point3d point)
        {
            if (!_s0.ClosestPoint(point, out double u, out double v)) return point;
            double h = (point - _s0.PointAt(u, v)) * _s0.NormalAt(u, v), u1 = _uv1.X + u - _uv0.X, v1 = _uv1.Y + v - _uv0.Y;
            return _s1.PointAt(u1, v1) + _s1.NormalAt(u1, v1) * h;
        }
    }
}
