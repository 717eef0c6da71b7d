/*
 * Creates Tekla beams of one chosen type from paired lists of start and end points. NewModelObject
 * sets position defaults by type: columns and pad footings are centred in plane and depth, and
 * panels sit at front depth. PreModifyObject copies the i-th pair of points onto the beam and then
 * hands over to the base class.
 */
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class BeamSolverInput : PartSolverInput<Beam>
    {
        public IList<Point> StartPoints { get; set; }

        public IList<Point> EndPoints { get; set; }

        /// <summary>
        /// Read by NewModelObject, so it must be set before any beam is created.
        /// </summary>
        public Beam.BeamTypeEnum Type;

        public override int Count
        {
            // Count follows StartPoints only; EndPoints is indexed directly with the same i, so it
            // needs at least as many entries.
            get { return StartPoints == null ? 0 : StartPoints.Count; }
        }

        public override ModelObject NewModelObject()
        {
            Beam beam = new Beam(Type);

            if (Type == Beam.BeamTypeEnum.COLUMN || Type == Beam.BeamTypeEnum.PAD_FOOTING)
            {
                beam.Position.Plane = Position.PlaneEnum.MIDDLE;
                beam.Position.Depth = Position.DepthEnum.MIDDLE;
            }
            else if (Type == Beam.BeamTypeEnum.PANEL)
            {
                beam.Position.Depth = Position.DepthEnum.FRONT;
            }
            return beam;
        }

        protected override void PreModifyObject(int i, Beam beam)
        {
            beam.StartPoint = StartPoints[i];
            beam.EndPoint = EndPoints[i];

            // A start and end at one point would make a zero-length beam, so the end is moved up.
            if (beam.StartPoint == beam.EndPoint) beam.EndPoint += new Point(0, 0, 100000);

            base.PreModifyObject(i, beam);
        }
    }
}
