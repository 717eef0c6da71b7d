/*
 * Builds bent plates in one of two ways. When PlateCollections has entries, each instance joins
 * its list of existing parts in sequence with Operation.CreateBentPlateByParts. Otherwise it
 * chains the contours of ContourCollections[i] into a ConnectiveGeometry, adding each later
 * contour as a leg, with an optional bend radius. Count follows whichever of the two sources is in
 * use.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Model;
using Tekla.Structures.Model.Operations;

namespace AllaTo.Tools
{
    class BentPlateSolverInput : PartSolverInput<BentPlate>
    {
        public IList<List<Part>> PlateCollections { get; set; }

        public IList<IList<Contour>> ContourCollections { get; set; }

        public IList<IList<double>> RadiusCollections { get; set; }

        public override int Count
        {
            get
            {
                // PlateCollections wins whenever it has entries, even if ContourCollections is
                // also set.
                return PlateCollections != null
                    && PlateCollections.Any()
                    ? PlateCollections.Count
                    : (ContourCollections == null ? 0 : ContourCollections.Count);
            }
        }

        public override ModelObject NewModelObject()
        {
            return new BentPlate();
        }

        protected override void PreModifyObject(int i, BentPlate bentPlate)
        {
            if (PlateCollections != null && PlateCollections.Any())
            {
                // The loop starts at 1, so the first pass joins parts 0 and 1, and each later pass
                // joins the previous result with part k. For parts A, B and C: A+B gives P1, then
                // P1+C. A list with fewer than two parts makes no call, and the passed-in plate is
                // kept. The plate returned by the last join is the one handed to the base class.
                for (int k = 1; k < PlateCollections[i].Count; k++)
                {
                    Part base_part = (k == 1) ? PlateCollections[i][k - 1] : bentPlate;
                    Part add_part = PlateCollections[i][k];
                    
                    bentPlate = Operation.CreateBentPlateByParts(base_part, add_part);
                }
            }
            else
            {
                ConnectiveGeometry g = null;
                // Contour 0 seeds the geometry. An empty contour list leaves g null, and null is
                // assigned to Geometry.
                for (int j = 0; j < ContourCollections[i].Count; j++)
                {
                    Contour contour = ContourCollections[i][j];

                    if (j == 0)
                    {
                        g = new ConnectiveGeometry(contour);
                    }
                    else
                    {
                        // -1 marks "no radius", which selects the AddLeg overload without a
                        // radius.
                        double rad = -1;
                        if (RadiusCollections != null && RadiusCollections.Any())
                        {
                            IList<double> radii = RadiusCollections.ElementAtOrLast(i);
                            if (radii != null && radii.Any())
                            {
                                // Leg j uses radii[j-1], clamped to the last radius. With radii
                                // {10, 20} and four contours, legs 1, 2 and 3 get 10, 20 and 20.
                                rad = radii[Math.Min(j - 1, radii.Count - 1)];
                            }
                        }

                        BentPlateGeometrySolver solver = new BentPlateGeometrySolver();
                        g = (rad < 0) ? 
                            solver.AddLeg(g, contour) : 
                            solver.AddLeg(g, contour, rad);
                    }
                }
                bentPlate.Geometry = g;
            }

            base.PreModifyObject(i, bentPlate);
        }
    }
}
