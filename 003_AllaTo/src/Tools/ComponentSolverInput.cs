/*
 * Builds the ComponentInput for each component from one of several sources. An explicit
 * ComponentInputs list takes priority. Otherwise main objects, secondary object groups and point
 * groups are combined into one input. Count follows the first non-empty source, in the same order.
 * After the input is set, the first model object found in it is stored in _lockObject.
 */
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    class ComponentSolverInput : BaseComponentSolverInput<Component>
    {
        public override int Count
        {
            get
            {
                // Priority example: with ComponentInputs empty, MainObjects holding 2 items and
                // PointGroups holding 5, Count is 2.
                return this.ComponentInputs != null && this.ComponentInputs.Any() ? this.ComponentInputs.Count
                    : (this.MainObjects != null && this.MainObjects.Any() ? this.MainObjects.Count
                    : (this.SecondaryObjectGroups != null && this.SecondaryObjectGroups.Any() ? this.SecondaryObjectGroups.Count
                    : (this.PointGroups == null ? 0 : this.PointGroups.Count)));
            }
        }

        protected override void PreModifyObject(int i, Component component)
        {
            // Base runs first, so name, number and attributes are set before the input is
            // attached.
            base.PreModifyObject(i, component);

            var input = new ComponentInput();

            if (this.ComponentInputs != null && this.ComponentInputs.Any())
            {
                // An explicit input is used as it is, and all the other sources are ignored for
                // it.
                input = this.ComponentInputs[i];
            }
            else
            {
                if (this.MainObjects != null && this.MainObjects.Any())
                {
                    input.AddInputObject(this.MainObjects[i]);
                }
                if (this.SecondaryObjectGroups != null && this.SecondaryObjectGroups.Any())
                {
                    // A group with one object is added singly and a larger group is added as a
                    // list; an empty group adds nothing.
                    var objectGroup = this.SecondaryObjectGroups.ElementAtOrLast(i);
                    if (objectGroup.Count == 1)
                    {
                        input.AddInputObject(objectGroup[0]);
                    }
                    else if (objectGroup.Count > 1)
                    {
                        input.AddInputObjects(new System.Collections.ArrayList(objectGroup));
                    }
                }
                if (this.PointGroups != null && this.PointGroups.Any())
                {
                    // One point becomes one input position, two become a pair, and three or more
                    // become a polygon; an empty group adds nothing.
                    var pointGroup = this.PointGroups.ElementAtOrLast(i);
                    if (pointGroup.Count == 1)
                    {
                        input.AddOneInputPosition(pointGroup[0]);
                    }
                    else if (pointGroup.Count == 2)
                    {
                        input.AddTwoInputPositions(pointGroup[0], pointGroup[1]);
                    }
                    else if (pointGroup.Count > 2)
                    {
                        input.AddInputPolygon(new Polygon
                        {
                            Points = new System.Collections.ArrayList(pointGroup)
                        });
                    }
                }
            }

            component.SetComponentInput(input);

            // Reset on each call; it stays null when the input holds only points.
            this._lockObject = null;

            foreach (InputItem item in input)
            {
                object data = item.GetData();
                if (data is ModelObject)
                {
                    this._lockObject = data;
                    break;
                }
            }
        }
    }
}
