/*
 * Places custom parts, one per point group, using two input points each. After the base
 * attributes, a position is applied. An explicit Positions list takes priority; otherwise a
 * Position is built from typed attribute keys. The first two points of group i are then set as the
 * input positions.
 */
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class CustomPartSolverInput : BaseComponentSolverInput<CustomPart>
    {
        public override int Count
        {
            get { return PointGroups == null ? 0 : PointGroups.Count; }
        }

        protected override void PreModifyObject(int i, CustomPart part)
        {
            base.PreModifyObject(i, part);

            this.ApplyPosition(i, part);

            // Groups with fewer than two points leave the input positions untouched, and any
            // points after the second are ignored.
            if (PointGroups != null && PointGroups.Count > i && PointGroups[i].Count > 1)
            {
                part.SetInputPositions(PointGroups[i][0], PointGroups[i][1]);
            }
        }

        private void ApplyPosition(int i, CustomPart part)
        {
            // Because of the else-if, a non-empty Positions list whose entry is null applies
            // nothing and never falls back to the attributes.
            if (this.Positions != null && this.Positions.Any())
            {
                var position = this.Positions.ElementAtOrLast(i);
                if (position != null)
                {
                    part.Position = position;
                    return;
                }
            }
            else if (this.Attributes != null && this.Attributes.Any())
            {
                var attr = this.Attributes.ElementAtOrLast(i);
                if (attr != null)
                {
                    // Starts from a fresh Position's defaults, and only keys with the expected
                    // types override them.
                    Position position = new Position();

                    // Enum keys need int values and offset keys need double values; for example,
                    // an int 50 stored under AtDepthValue is ignored.
                    if (attr.ContainsKey("AtDepth") && attr["AtDepth"] is int)
                    {
                        position.Depth = (Position.DepthEnum)attr["AtDepth"];
                    }
                    if (attr.ContainsKey("Rotation") && attr["Rotation"] is int)
                    {
                        position.Rotation = (Position.RotationEnum)attr["Rotation"];
                    }
                    if (attr.ContainsKey("OnPlane") && attr["OnPlane"] is int)
                    {
                        position.Plane = (Position.PlaneEnum)attr["OnPlane"];
                    }

                    if (attr.ContainsKey("AtDepthValue") && attr["AtDepthValue"] is double)
                    {
                        position.DepthOffset = (double)attr["AtDepthValue"];
                    }
                    if (attr.ContainsKey("RotationValue") && attr["RotationValue"] is double)
                    {
                        position.RotationOffset = (double)attr["RotationValue"];
                    }
                    if (attr.ContainsKey("OnPlaneValue") && attr["OnPlaneValue"] is double)
                    {
                        position.PlaneOffset = (double)attr["OnPlaneValue"];
                    }

                    part.Position = position;
                }
            }
        }
    }
}
