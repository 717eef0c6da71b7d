/*
 * Creates polybeams of one chosen type, padding short point lists to three points and converting
 * every point into a contour point.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class PolyBeamSolverInput : PartSolverInput<PolyBeam>
    {
        public IList<IList<Point>> PointsCollection { get; set; }

        public PolyBeam.PolyBeamTypeEnum Type;

        public override int Count
        {
            get { return PointsCollection == null ? 0 : PointsCollection.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new PolyBeam(Type);
        }

        protected override void PreModifyObject(int i, PolyBeam beam)
        {
            if (PointsCollection[i].Count < 3)
            {
                // The list is copied into a new List and stored back, so points can be added to it
                // even if the original was fixed-size. For example, one point p0 becomes p0, then
                // p0+(1000,1000,0), then that point plus (0,0,100000).
                PointsCollection[i] = PointsCollection[i].ToList();
                if (PointsCollection[i].Count == 0) PointsCollection[i].Add(new Point(0, 0, 0));
                if (PointsCollection[i].Count == 1) PointsCollection[i].Add(PointsCollection[i][0] + new Point(1000, 1000, 0));
                if (PointsCollection[i].Count == 2) PointsCollection[i].Add(PointsCollection[i][1] + new Point(0, 0, 100000));
            }

            // Points that are already ContourPoints are kept; plain points are wrapped with a null
            // chamfer.
            beam.Contour.ContourPoints = new ArrayList(PointsCollection[i]
                .Select(p => p is ContourPoint ? p : new ContourPoint(p, null))
                .ToList());

            base.PreModifyObject(i, beam);
        }
    }
}
