/*
 * Configures details attached to a primary object at a reference point. The detail is deleted when
 * its primary object changes. Detail type and auto-direction get defaults that attributes can
 * override. The reference point is then taken from the point groups, and the detail is deleted
 * again if that point differs from the current one.
 */
using System.Linq;
using Tekla.Structures;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class DetailSolverInput : BaseComponentSolverInput<Detail>
    {
        public override int Count
        {
            get
            {
                return MainObjects == null || !MainObjects.Any() ? 0
                    : (this.PointGroups == null || this.PointGroups.Count <= this.MainObjects.Count ? this.MainObjects.Count
                    : this.PointGroups.Count);
            }
        }

        protected override void PreModifyObject(int i, Detail detail)
        {
            // Read once and used both for the comparison and for SetPrimaryObject.
            ModelObject newMainObject = MainObjects.ElementAtOrLast(i);
            ModelObject oldMainObject = detail.GetPrimaryObject();
            if (oldMainObject == null || oldMainObject.Identifier.ID != newMainObject.Identifier.ID)
            {
                detail.Delete();
            }

            base.PreModifyObject(i, detail);

            this.ApplyDetailTypeAndDirection(i, detail);
            detail.SetPrimaryObject(newMainObject);

            if (PointGroups != null && PointGroups.Any())
            {
                Tekla.Structures.Geometry3d.Point p;
                // A single group holds one point per detail, picked by ElementAtOrLast(i). With
                // several groups, each detail takes the first point of its own group.
                if (PointGroups.Count == 1)
                {
                    p = PointGroups[0].ElementAtOrLast(i);
                }
                else
                {
                    p = PointGroups.ElementAtOrLast(i)[0];
                }

                // When the stored reference point differs from p, the existing detail is deleted
                // before the new point is set.
                if (detail.GetReferencePoint() != p)
                {
                    detail.Delete();
                }
                detail.SetReferencePoint(p);
            }
        }

        protected override bool PostInsertObject(int i, Detail detail)
        {
            // The base result is ignored, and true is always returned.
            base.PostInsertObject(i, detail);

            return true;
        }

        private void ApplyDetailTypeAndDirection(int i, Detail detail)
        {
            // These defaults are set before the attribute check, so they apply even when there are
            // no attributes.
            detail.DetailType = DetailTypeEnum.INTERMEDIATE;
            detail.AutoDirectionType = AutoDirectionTypeEnum.AUTODIRECTION_SMART;

            if (this.Attributes == null || !this.Attributes.Any()) return;

            Attributes attributes = this.Attributes.ElementAtOrLast(i);
            if (attributes == null) return;

            if (attributes.ContainsKey("detail_type") && attributes["detail_type"] is int)
            {
                detail.DetailType = (DetailTypeEnum)attributes["detail_type"];
            }
            if (attributes.ContainsKey("position_type") && attributes["position_type"] is int)
            {
                detail.PositionType = (PositionTypeEnum)attributes["position_type"];
            }
            // Only the presence of an int under this key matters; it switches to work-plane
            // auto-direction.
            if (attributes.ContainsKey("zsuunta") && attributes["zsuunta"] is int)
            {
                detail.AutoDirectionType = AutoDirectionTypeEnum.AUTODIRECTION_AS_WORKPLANE;
            }
        }
    }
}
