/*
 * Creates contour plates, one per contour, and rejects contours that cannot form a plate.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class PlateSolverInput : PartSolverInput<ContourPlate>
    {
        public IList<Contour> ContourPointsCollection { get; set; }

        public override int Count
        {
            get { return ContourPointsCollection == null ? 0 : ContourPointsCollection.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ContourPlate();
        }

        protected override void PreModifyObject(int i, ContourPlate plate)
        {
            // At least three points are required, and an exception reports the actual count before
            // anything is assigned.
            if (ContourPointsCollection[i].ContourPoints.Count < 3)
                throw new Exception("Too few points (" + ContourPointsCollection[i].ContourPoints.Count + ") in plate contour.");
            plate.Contour = ContourPointsCollection[i];

            base.PreModifyObject(i, plate);
        }
    }
}
