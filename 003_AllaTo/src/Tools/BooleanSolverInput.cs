/*
 * Attaches cutting objects (boolean parts, cut planes and fittings) to father objects, one object
 * per index. The shared base sets Father for index i, and each subclass adds its cutting geometry
 * and its own Count rule. In all three subclasses, when there is exactly one father, the count
 * follows the operative parts or planes; with several fathers it follows the fathers. Fathers,
 * operative parts and planes are therefore looked up with ElementAtOrLast rather than a plain
 * indexer. Boolean parts can also delete their operative parts afterwards and report this through
 * PostModifyObject.
 */
namespace AllaTo.Tools
{
    using System.Collections.Generic;
    using System.Linq;
    using MoreLinq;

    using g3 = Tekla.Structures.Geometry3d;

    using Tekla.Structures;
    using Tekla.Structures.Filtering;
    using Tekla.Structures.Filtering.Categories;
    using Tekla.Structures.Model;

    /// <summary>
    /// T = [BooleanPart, CutPlane, Fitting]
    /// </summary>
    /// <typeparam name="T"></typeparam>
    internal abstract class BooleanSolverInput<T> : SolverInput<T>, IBooleanSolverInput where T : Boolean, new()
    {

        #region Methods
        protected override void PreModifyObject(int i, T boolean)
        {
            // Subclass counts can exceed FatherObjects.Count, so the father is not read with a
            // plain indexer.
            boolean.Father = this.FatherObjects.ElementAtOrLast(i);

            base.PreModifyObject(i, boolean);
        }
        #endregion

        #region Interface Implementation
        public IList<ModelObject> FatherObjects { get; set; }

        public override int Count
        {
            get
            {
                // Base rule of one object per father; each subclass replaces it.
                if (this.FatherObjects == null)
                {
                    return 0;
                }

                return this.FatherObjects.Count;
            }
        }
        #endregion
    }

    internal class BooleanPartSolverInput : BooleanSolverInput<BooleanPart>
    {

        #region Methods
        protected override void PreModifyObject(int i, BooleanPart booleanPart)
        {
            base.PreModifyObject(i, booleanPart);

            // Only an operative part that already exists in the model is attached; otherwise the
            // operative part is not set in this call.
            Part operativePart = this.OperativeParts.ElementAtOrLast(i);
            if (operativePart.Identifier.IsValid())
            {
                // The existing boolean is deleted and given a new empty identifier, so the object
                // no longer refers to the removed model instance when it is written again.
                booleanPart.Delete();
                booleanPart.Identifier = new Identifier();
                operativePart.Class = "BlOpCl";
                booleanPart.OperativePart = operativePart;
            }
        }

        protected override bool PostModifyObject(int i, BooleanPart booleanPart)
        {
            // The base result is ignored. The return value says only whether an operative part was
            // deleted.
            base.PostModifyObject(i, booleanPart);

            // With 3 fathers and 1 operative part, i=0 and i=1 fail both tests and only i=2 (2 >=
            // 3-1) deletes the shared part, after its last use. With 1 father and 3 operative
            // parts, every index passes one of the two tests, so each part is deleted.
            if (this.DeleteOperativeParts && (i < this.OperativeParts.Count - 1 || i >= this.FatherObjects.Count - 1))
            {
                Part operativePart = this.OperativeParts.ElementAtOrLast(i);
                if (operativePart.Identifier.IsValid())
                {
                    operativePart.Delete();
                    return true;
                }
            }

            return false;
        }
        #endregion

        #region Interface Implementation
        public IList<Part> OperativeParts { get; set; }

        public bool DeleteOperativeParts { get; set; }

        public override int Count
        {
            get
            {
                // If either list is empty, no objects are made. For example, 1 father with 4
                // operative parts gives 4 booleans, and 3 fathers with 1 operative part gives 3.
                if (this.FatherObjects == null || !this.FatherObjects.Any()
                    || this.OperativeParts == null || !this.OperativeParts.Any())
                {
                    return 0;
                }

                if (this.FatherObjects.Count != 1)
                {
                    return this.FatherObjects.Count;
                }

                return this.OperativeParts.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new BooleanPart();
        }
        #endregion
    }

    internal class CutPlaneSolverInput : BooleanSolverInput<CutPlane>
    {

        #region Methods
        protected override void PreModifyObject(int i, CutPlane cutPlane)
        {
            base.PreModifyObject(i, cutPlane);

            // Planes can hold one entry for several fathers or several entries for one father, so
            // the plane is looked up in the same way as the father.
            cutPlane.Plane = this.Planes.ElementAtOrLast(i);
        }
        #endregion

        public IList<Plane> Planes { get; set; }

        public override int Count
        {
            get
            {
                // Same count rule as boolean parts, with planes in place of operative parts: 1
                // father with 3 planes gives 3 cuts.
                if (this.FatherObjects == null || !this.FatherObjects.Any()
                    || this.Planes == null || !this.Planes.Any())
                {
                    return 0;
                }

                if (this.FatherObjects.Count != 1)
                {
                    return this.FatherObjects.Count;
                }

                return this.Planes.Count;
            }
        }

        public override bool AlwaysRegenerate
        {
            get
            {
                return true;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new CutPlane();
        }
    }

    internal class FittingSolverInput : BooleanSolverInput<Fitting>
    {

        #region Methods
        protected override void PreModifyObject(int i, Fitting fitting)
        {
            base.PreModifyObject(i, fitting);

            // Plane lookup and counting follow CutPlaneSolverInput, with a fitting in place of a
            // cut plane.
            fitting.Plane = this.Planes.ElementAtOrLast(i);
        }
        #endregion

        #region Interface Implementation
        public IList<Plane> Planes { get; set; }

        public override int Count
        {
            get
            {
                if (this.FatherObjects == null || !this.FatherObjects.Any()
                    || this.Planes == null || !this.Planes.Any())
                {
                    return 0;
                }

                if (this.FatherObjects.Count != 1)
                {
                    return this.FatherObjects.Count;
                }

                return this.Planes.Count;
            }
        }

        public override bool AlwaysRegenerate
        {
            get
            {
                return true;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new Fitting();
        }
        #endregion
    }
}
