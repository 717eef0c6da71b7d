/*
 * Holds one corner of an offset shape: its point, its unit miter direction and its offset scale
 * factor.
 */
using System;
using Rhino.Geometry;

namespace CurveComponents.Offset
{
    public class OffsetVertex
    {
        private readonly Point3d _point;
        private readonly Vector3d _direction;
        private readonly double _factor;

        public OffsetVertex(Point3d point, Vector3d direction, Vector3d span)
        {
            _point = point;
            _direction = direction;

            // Factor is 1/sin of the angle to the outgoing segment, giving 1 at a straight vertex
            // and about 1.414 at 45°.
            var theta = Vector3d.VectorAngle(direction, span);
            _factor = 1 / Math.Sin(theta);
        }

        public Point3d Point => _point;
        public Vector3d Direction => _direction;
        public double Factor => _factor;
    }
}
