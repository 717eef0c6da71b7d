/*
 * Creates lofted plates, one per list of base curves, with an optional face type chosen per
 * instance.
 */
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class LoftedPlateSolverInput : PartSolverInput<LoftedPlate>
    {
        public IList<List<ICurve>> BaseCurvesCollection { get; set; }

        public IList<LoftedPlate.LoftedPlateFaceTypeEnum> FaceTypes { get; set; }

        public override int Count
        {
            get { return BaseCurvesCollection == null ? 0 : BaseCurvesCollection.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new LoftedPlate();
        }

        protected override void PreModifyObject(int i, LoftedPlate loftedPlate)
        {
            // BaseCurvesCollection is indexed directly, since Count is taken from it.
            loftedPlate.BaseCurves = BaseCurvesCollection[i];

            // With no face types, the plate keeps the face type it already has.
            if (FaceTypes != null && FaceTypes.Any())
            {
                loftedPlate.FaceType = FaceTypes.ElementAtOrLast(i);
            }

            base.PreModifyObject(i, loftedPlate);
        }
    }
}
