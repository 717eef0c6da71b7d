/*
 * Sets up one seam per main object, linking it to a primary part, its secondary parts and an
 * optional input polygon. An existing seam whose primary object does not match the main object for
 * its index is deleted before the base setup runs. PostInsertObject always reports success,
 * whatever the base returns.
 */
namespace AllaTo.Tools
{
    using System.Collections;
    using Tekla.Structures.Model;

    internal class SeamSolverInput : BaseComponentSolverInput<Seam>
    {
        protected override void PreModifyObject(int i, Seam seam)
        {
            ModelObject primaryObject = seam.GetPrimaryObject();
            // Compares by model ID. A seam with no primary object is also deleted.
            if (primaryObject == null || primaryObject.Identifier.ID != this.MainObjects[i].Identifier.ID)
            {
                seam.Delete();
            }

            base.PreModifyObject(i, seam);

            seam.AutoDirectionType = Tekla.Structures.AutoDirectionTypeEnum.AUTODIR_FROM_ATTRIBUTE_FILE;

            ComponentInput input = new ComponentInput();
            seam.SetPrimaryObject(this.MainObjects[i]);

            ArrayList secondaryObjects = new ArrayList();
            if (this.SecondaryObjectGroups != null)
            {
                // With several main objects and one secondary group, the group is spread one part
                // per main object: mains [A, B] with groups [[x, y]] pair A with x and B with y.
                // Otherwise group i is used whole.
                if (this.MainObjects.Count > 1 && this.SecondaryObjectGroups.Count == 1 && this.SecondaryObjectGroups[0].Count > i)
                {
                    secondaryObjects.Add(this.SecondaryObjectGroups[0][i]);
                }
                else if (this.SecondaryObjectGroups.Count > i)
                {
                    secondaryObjects.AddRange(this.SecondaryObjectGroups[i]);
                }
            }

            seam.SetSecondaryObjects(secondaryObjects);

            // The input polygon is set only when a point group exists for this index.
            if (this.PointGroups != null && this.PointGroups.Count > i)
            {
                seam.SetInputPolygon(new Polygon { Points = new ArrayList(this.PointGroups[i]) });
            }
        }

        protected override bool PostInsertObject(int i, Seam seam)
        {
            base.PostInsertObject(i, seam);

            return true;
        }
    }
}
