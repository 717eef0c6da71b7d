/*
 * Builds one bolt group per entry in Planes, each laid out in a local coordinate system taken from
 * that plane. PreModifyObject saves the model's current transformation plane into _currentPlane
 * and switches to the plane for index i. It then sets the parts, the end points and a fixed set of
 * bolt properties before calling the base. PostModifyObject puts the saved plane back, so each
 * PreModifyObject must be followed by the PostModifyObject for the same object before the next one
 * starts. BoltArraySolverInput adds a fixed set of spacing values on top of these shared settings.
 */
namespace AllaTo.Tools
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using MoreLinq;

    using Tekla.Structures.Model;
    using Tekla.Structures.Filtering;
    using Tekla.Structures.Filtering.Categories;

    using g3 = Tekla.Structures.Geometry3d;

    internal abstract class BoltGroupSolverInput<T> : SolverInput<T>, IBoltGroupSolverInput where T : BoltGroup, new()
    {
        /// <summary>
        /// Obtained once, when this input object is constructed, and reused for every save and
        /// restore of the work plane.
        /// </summary>
        private WorkPlaneHandler _workPlaneHandler = new Model().GetWorkPlaneHandler();

        /// <summary>
        /// Holds only the plane saved by the latest PreModifyObject, so a second Pre call before
        /// the matching Post would overwrite it.
        /// </summary>
        private TransformationPlane _currentPlane;

        public IList<string> AttributeFiles { get; set; }

        public IList<Attributes> Attributes { get; set; }

        public IList<Part> MainObjects { get; set; }

        public IList<List<Part>> SecondaryObjects { get; set; }

        public IList<Plane> Planes { get; set; }

        public override int Count
        {
            get
            {
                // Without main objects there is nothing to bolt to, so no groups are produced even
                // when planes exist. Otherwise there is one group per plane.
                if (this.Planes == null || this.MainObjects == null || !this.MainObjects.Any())
                {
                    return 0;
                }

                return this.Planes.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new T();
        }

        protected override void PreModifyObject(int i, T boltGroup)
        {
            _currentPlane = this._workPlaneHandler.GetCurrentTransformationPlane();

            try
            {
                Plane plane = this.Planes[i];
                // The local X and Y axes come from the plane, so the fixed coordinates set below
                // are measured in that plane rather than in global coordinates.
                TransformationPlane transformationPlane = new TransformationPlane(plane.Origin, plane.AxisX, plane.AxisY);
                this._workPlaneHandler.SetCurrentTransformationPlane(transformationPlane);

                // For a group that already exists in the model, Select loads its stored properties
                // before they are overwritten here.
                if (boltGroup.Identifier.IsValid())
                {
                    boltGroup.Select();
                }

                // Both ends lie on the local X axis of the plane, 1000 units apart, starting at
                // the plane origin.
                g3.Point firstPosition = new g3.Point();
                g3.Point secondPosition = new g3.Point(1000, 0, 0);
                boltGroup.FirstPosition = firstPosition;
                boltGroup.SecondPosition = secondPosition;
                boltGroup.PartToBoltTo = this.MainObjects.ElementAtOrLast(i);
                // Clears extra parts left from earlier runs so they do not pile up. The loop walks
                // a new ArrayList built from the collection, so removing parts does not change the
                // sequence being enumerated.
                foreach (Part part in new ArrayList(boltGroup.OtherPartsToBolt))
                {
                    boltGroup.RemoveOtherPartToBolt(part);
                }

                // When there is a secondary list for this index, its first part becomes the bolted
                // part and the rest are added as extra parts. An empty list at this index fails on
                // element zero. Without a list, the main object is both the part bolted to and the
                // part bolted.
                if (this.SecondaryObjects != null && this.SecondaryObjects.Count > i)
                {
                    boltGroup.PartToBeBolted = this.SecondaryObjects[i][0];
                    foreach (Part secondaryPart in this.SecondaryObjects[i].Skip(1))
                    {
                        boltGroup.AddOtherPartToBolt(secondaryPart);
                    }
                }
                else
                {
                    boltGroup.PartToBeBolted = this.MainObjects.ElementAtOrLast(i);
                }

                // These are the same fixed values for every group, and they are set before the
                // base call.
                boltGroup.BoltSize = 16;
                boltGroup.Tolerance = 3;
                boltGroup.BoltStandard = "7968";
                boltGroup.BoltType = BoltGroup.BoltTypeEnum.BOLT_TYPE_WORKSHOP;
                boltGroup.CutLength = 105;
                boltGroup.Length = 50;
                boltGroup.ExtraLength = 15;
                boltGroup.ThreadInMaterial = BoltGroup.BoltThreadInMaterialEnum.THREAD_IN_MATERIAL_YES;
                boltGroup.Bolt = true;
                boltGroup.Washer1 = true;
                boltGroup.Washer2 = true;
                boltGroup.Washer3 = true;
                boltGroup.Nut1 = true;
                boltGroup.Nut2 = true;
                boltGroup.Hole1 = true;
                boltGroup.Hole2 = true;
                boltGroup.Hole3 = true;
                boltGroup.Hole4 = true;
                boltGroup.Hole5 = true;

                base.PreModifyObject(i, boltGroup);
            }
            catch
            {
                // Restores the saved plane before rethrowing, so the model is not left in the
                // local plane while the exception propagates.
                this._workPlaneHandler.SetCurrentTransformationPlane(this._currentPlane);
                throw;
            }
        }

        protected override bool PostModifyObject(int i, T boltGroup)
        {
            // Returns the model to the plane saved in PreModifyObject for this object.
            this._workPlaneHandler.SetCurrentTransformationPlane(this._currentPlane);

            return base.PostModifyObject(i, boltGroup);
        }
    }

    internal class BoltArraySolverInput : BoltGroupSolverInput<BoltArray>
    {
        protected override void PreModifyObject(int i, BoltArray boltGroup)
        {
            base.PreModifyObject(i, boltGroup);

            // Existing distances are removed from the last index down, so each removal leaves the
            // lower indexes valid. Both lists are then rebuilt with the three values 0, 100 and
            // 200.
            for (int index = boltGroup.GetBoltDistXCount() - 1; index >= 0; index--)
            {
                boltGroup.RemoveBoltDistX(index);
            }

            for (int index = boltGroup.GetBoltDistYCount() - 1; index >= 0; index--)
            {
                boltGroup.RemoveBoltDistY(index);
            }

            boltGroup.AddBoltDistX(0);
            boltGroup.AddBoltDistX(100);
            boltGroup.AddBoltDistX(200);
            boltGroup.AddBoltDistY(0);
            boltGroup.AddBoltDistY(100);
            boltGroup.AddBoltDistY(200);
        }

        /// <summary>
        /// Adds nothing of its own; the base call restores the work plane.
        /// </summary>
        protected override bool PostModifyObject(int i, BoltArray boltGroup)
        {
            return base.PostModifyObject(i, boltGroup);
        }
    }
}
