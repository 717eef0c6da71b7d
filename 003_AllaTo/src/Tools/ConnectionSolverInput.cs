/*
 * Configures connections between a primary object and an optional group of secondary objects. When
 * the connection's current primary differs from the new one, or there is none, the connection is
 * deleted first. Base attributes are then applied, followed by position type and auto-direction
 * from the attributes, and finally the primary and secondary objects are set.
 */
using System.Linq;
using Tekla.Structures;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class ConnectionSolverInput : BaseComponentSolverInput<Connection>
    {
        public override int Count
        {
            get
            {
                // Count is the main-object count unless there are more secondary groups. Examples:
                // 2 mains and 3 groups give 3; 3 mains and 1 group give 3; no mains give 0.
                return MainObjects == null || !MainObjects.Any() ? 0
                    : (this.SecondaryObjectGroups == null || this.SecondaryObjectGroups.Count <= this.MainObjects.Count ? this.MainObjects.Count
                    : this.SecondaryObjectGroups.Count);
            }
        }

        protected override void PreModifyObject(int i, Connection connection)
        {
            ModelObject oldMainObject = connection.GetPrimaryObject();
            // The comparison uses Identifier.ID, not object references.
            if (oldMainObject == null || oldMainObject.Identifier.ID != MainObjects.ElementAtOrLast(i).Identifier.ID)
            {
                connection.Delete();
            }

            base.PreModifyObject(i, connection);

            this.ApplyPositionTypeAndDirection(i, connection);
            connection.SetPrimaryObject(MainObjects.ElementAtOrLast(i));

            if (SecondaryObjectGroups != null && SecondaryObjectGroups.Any())
            {
                var objectGroup = this.SecondaryObjectGroups.ElementAtOrLast(i);
                connection.SetSecondaryObjects(new System.Collections.ArrayList(objectGroup));
            }
        }

        protected override bool PostInsertObject(int i, Connection connection)
        {
            // The base result is ignored, and true is always returned.
            base.PostInsertObject(i, connection);

            return true;
        }

        private void ApplyPositionTypeAndDirection(int i, Connection connection)
        {
            if (this.Attributes == null || !this.Attributes.Any()) return;

            Attributes attributes = this.Attributes.ElementAtOrLast(i);
            if (attributes == null) return;

            // The value must be a boxed int, which is cast to PositionTypeEnum.
            if (attributes.ContainsKey("position_type") && attributes["position_type"] is int)
            {
                connection.PositionType = (PositionTypeEnum)attributes["position_type"];
            }
            // Only the presence of an int under this key matters, not its value; it switches to
            // work-plane auto-direction. Otherwise AutoDirectionType is left unchanged.
            if (attributes.ContainsKey("zsuunta") && attributes["zsuunta"] is int)
            {
                connection.AutoDirectionType = AutoDirectionTypeEnum.AUTODIRECTION_AS_WORKPLANE;
            }
        }
    }
}
