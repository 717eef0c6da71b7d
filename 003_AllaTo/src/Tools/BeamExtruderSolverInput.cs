/*
 * Turns a point polyline into a chain of beams, beam i running from Points[i] to Points[i+1].
 * After each beam is written, fittings that carry the BRIDGE_GEN user property are deleted and new
 * ones are inserted at the beam's inner vertices. Each new fitting plane bisects the angle to the
 * neighbouring segment. A closed polyline, whose first point equals its last, also gets fittings
 * at the seam. FittingType picks none, a vertical plane from flattened directions, or a plane
 * following the 3D segment directions.
 */
using Grasshopper;
using Grasshopper.Kernel;
using AllaTo.Types;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    internal class BeamExtruderSolverInput : PartSolverInput<Beam>
    {
        public enum FittingTypeEnum
        {
            None = 0,
            SpiritLevel = 1,
            ByBeamAxis = 2,
        }

        public IList<Point> Points { get; set; }
        public FittingTypeEnum FittingType { get; set; }

        public override int Count
        {
            get
            {
                if (Points == null)
                    return 0;

                // One beam per segment: 4 points give 3 beams.
                return Points.Count - 1;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new Beam();
        }

        protected override void PreModifyObject(int i, Beam beam)
        {
            beam.StartPoint = Points[i];
            beam.EndPoint = Points[i + 1];

            // Coincident points would give a zero-length beam, so the end is raised by 20000 in Z.
            if (beam.StartPoint == beam.EndPoint)
                beam.EndPoint += new Point(0, 0, 20000);

            base.PreModifyObject(i, beam);
        }

        protected override bool PostModifyObject(int i, Beam beam)
        {
            DeleteInsertedFittings(beam);

            var points = Points;

            // For i = 0 on a closed polyline P0,P1,P2,P0, the previous point is Points[Count-2] =
            // P2, giving the start fitting P2,P0,P1.
            if (i > 0)
                InsertFitting(beam, points[i - 1], points[i], points[i + 1], FittingType);
            else if (Points.First().Equals(Points.Last()))
                InsertFitting(beam, points[Points.Count - 2], points[i], points[i + 1], FittingType);

            // The last beam gets an end fitting only when the polyline is closed: beam 2 (P2 to
            // P0) wraps to points[1], giving P2,P0,P1.
            if (i < points.Count - 2)
                InsertFitting(beam, points[i], points[i + 1], points[i + 2], FittingType);
            else if (Points.First().Equals(Points.Last()))
                InsertFitting(beam, points[i], points[i + 1], points[1], FittingType);

            base.PostModifyObject(i, beam);
            return true;
        }

        private void InsertFitting(Part beam, Point prevPoint, Point thisPoint, Point nextPoint, FittingTypeEnum fittingType = FittingTypeEnum.SpiritLevel)
        {
            if (fittingType == FittingTypeEnum.None)
                return;

            var planeOffset = 1000;

            var v01 = new Vector(prevPoint - thisPoint);
            var v21 = new Vector(nextPoint - thisPoint);

            // Both neighbours must be more than 1 unit away (squared length above 1); otherwise no
            // fitting is inserted.
            if (v01.Dot(v01) > 1 && v21.Dot(v21) > 1) // Prevent zero vectors
            {
                if (fittingType == FittingTypeEnum.SpiritLevel)
                {
                    // SpiritLevel flattens both directions, so the bisector is horizontal.
                    v01.Z = 0;
                    v21.Z = 0;
                }

                v01.Normalize();
                v21.Normalize();

                Vector axisX;
                // For a nearly straight continuation, v01 + v21 is close to zero, so the X axis is
                // taken perpendicular to v21 and the vertical instead.
                if (v01.Dot(v21) < -0.999998) // Is not robust enough
                    axisX = v21.Cross(new Vector(0, 0, 1)); // Use UP-Vector (Y crossed Z with to obtain left orientation ?!)
                else
                    axisX = new Vector(v01 + v21);

                // Scales the bisector to length planeOffset (1000); the sum of the two unit
                // vectors bisects the vertex angle.
                axisX.Normalize(planeOffset);

                Vector axisY;
                // With SpiritLevel the plane's Y axis is vertical, making the cut plane vertical;
                // otherwise Y is v21 × X, so the plane contains the bisector and the normal of the
                // two segments.
                if (fittingType == FittingTypeEnum.SpiritLevel)
                    axisY = new Vector(0, 0, planeOffset);
                else
                {
                    axisY = v21.Cross(axisX);
                    axisY.Normalize(planeOffset);
                }

                var plane = new Plane
                {
                    Origin = thisPoint,
                    AxisX = axisX,
                    AxisY = axisY
                };

                var fitting = new Fitting();
                fitting.Father = beam;
                fitting.Plane = plane;
                fitting.Insert();
                // The BRIDGE_GEN mark is what DeleteInsertedFittings looks for, so only fittings
                // made here are replaced on the next run.
                fitting.SetUserProperty("BRIDGE_GEN", 1);
            }
        }

        /// <summary>
        /// Deletes child fittings for which the BRIDGE_GEN lookup succeeds and leaves other
        /// fittings alone; any exception during enumeration is swallowed.
        /// </summary>
        private void DeleteInsertedFittings(Part beam)
        {
            if (beam == null)
                return;

            try
            {
                var children = beam.GetChildren();
                if (children == null)
                    return;

                var userProp = 0;
                while (children.MoveNext())
                {
                    if (children.Current is Fitting)
                    {
                        var fitting = children.Current as Fitting;
                        if (fitting.GetUserProperty("BRIDGE_GEN", ref userProp))
                            fitting.Delete();
                    }
                }
            }
            catch
            {
            }
        }
    }
}
