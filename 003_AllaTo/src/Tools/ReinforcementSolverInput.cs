/*
 * Fills reinforcement objects (single bars and straight, curved and circular bar groups) from
 * parallel per-index input lists. Each subclass's PreModifyObject first sets its geometry and its
 * type-specific attributes, then calls down the chain. The shared base therefore runs last: it
 * sets Father and the cover offsets, then passes control to SolverInput. Every attributes list is
 * optional and is read with ElementAtOrLast. A null or empty list, or a null entry, leaves that
 * group of properties on the object as it was. Each concrete class replaces Count with the size of
 * its own geometry list.
 */
namespace AllaTo.Tools
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;

    using AllaTo.Types;

    using MoreLinq;

    using Tekla.Structures.Model;

    using g3 = Tekla.Structures.Geometry3d;

    internal abstract class ReinforcementSolverInput<T> : SolverInput<T>, IReinforcementSolverInput where T : Tekla.Structures.Model.Reinforcement, new()
    {

        #region Methods
        protected override void PreModifyObject(int i, T reinforcement)
        {
            // Subclasses call this at the end of their own PreModifyObject, so Father and the
            // cover offsets are applied after their geometry and attributes.
            reinforcement.Father = this.FatherObjects.ElementAtOrLast(i);

            this.ApplyCoverAttributes(i, reinforcement);

            base.PreModifyObject(i, reinforcement);
        }

        private void ApplyCoverAttributes(int i, T reinforcement)
        {
            if (this.CoverAttributes == null || !this.CoverAttributes.Any())
            {
                return;
            }

            CoverAttributes attr = this.CoverAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            // A new ArrayList is built from the stored offsets, so attr.OnPlaneOffsets must not be
            // null. Later edits to the reinforcement's list do not change the shared attributes
            // entry.
            reinforcement.OnPlaneOffsets = new ArrayList(attr.OnPlaneOffsets);
            reinforcement.FromPlaneOffset = attr.FromPlaneOffset;
            reinforcement.StartPointOffsetType = attr.StartPointOffsetType;
            reinforcement.StartPointOffsetValue = attr.StartPointOffsetValue;
            reinforcement.EndPointOffsetType = attr.EndPointOffsetType;
            reinforcement.EndPointOffsetValue = attr.EndPointOffsetValue;

            // Start and end from-plane offsets exist only on group types, so single bars skip
            // them. Casting to object lets the generic T be tested against BaseRebarGroup.
            if ((object)reinforcement is BaseRebarGroup)
            {
                (reinforcement as BaseRebarGroup).StartFromPlaneOffset = attr.StartFromPlaneOffset;
                (reinforcement as BaseRebarGroup).EndFromPlaneOffset = attr.EndFromPlaneOffset;
            }
        }
        #endregion

        #region Interface Implementation
        public IList<ModelObject> FatherObjects { get; set; }

        private IList<RebarAttributes> _rebarAttributes;
        public IList<RebarAttributes> RebarAttributes
        {
            get { return _rebarAttributes; }
            set
            {
                // Phases and UDAs are built entry by entry from the same list, and each is set to
                // null when no entry carries a value. For example, phases of null and 2 give a
                // Phases list of [null, 2], while phases that are all null give null. Assigning
                // null leaves both derived lists as they were.
                if (value != null)
                {
                    List<int?> phases = value.Select(a => a?.Phase).ToList();
                    this.Phases = phases.Any(p => p.HasValue) ? phases : null;

                    List<Attributes> udas = value.Select(a => a?.UDAs).ToList();
                    this.UDAs = udas.Any(u => u != null) ? udas : null;
                }

                _rebarAttributes = value;
            }
        }

        public IList<HookAttributes> HookAttributes { set; get; }

        public IList<CoverAttributes> CoverAttributes { get; set; }
        #endregion
    }

    internal class SingleRebarSolverInput : ReinforcementSolverInput<SingleRebar>
    {
        #region Methods
        protected override void PreModifyObject(int i, SingleRebar rebar)
        {
            // Polygons is read with a plain index, which stays in range because Count is
            // Polygons.Count.
            rebar.Polygon = this.Polygons[i];

            this.ApplyRebarAttributes(i, rebar);

            this.ApplyHookAttributes(i, rebar);

            base.PreModifyObject(i, rebar);
        }

        private void ApplyRebarAttributes(int i, SingleRebar reinforcement)
        {
            if (this.RebarAttributes == null || !this.RebarAttributes.Any())
            {
                return;
            }

            RebarAttributes attr = this.RebarAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            reinforcement.NumberingSeries = attr.NumberingSeries;
            reinforcement.Name = attr.Name;
            reinforcement.Size = attr.Size;
            reinforcement.Grade = attr.Grade;
            // RadiusValues is copied into a new ArrayList, so the attribute's list must not be
            // null.
            reinforcement.RadiusValues = new ArrayList(attr.RadiusValues);
            reinforcement.Class = attr.Class;
        }

        private void ApplyHookAttributes(int i, SingleRebar reinforcement)
        {
            if (this.HookAttributes == null || !this.HookAttributes.Any())
            {
                return;
            }

            HookAttributes attr = this.HookAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            reinforcement.StartHook = attr.StartHook;
            reinforcement.EndHook = attr.EndHook;
        }
        #endregion

        #region Interface Implementation
        public IList<Polygon> Polygons { get; set; }

        public override int Count
        {
            get
            {
                if (this.Polygons == null)
                {
                    return 0;
                }

                return this.Polygons.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new SingleRebar();
        }
        #endregion
    }

    internal abstract class IBaseRebarGroupSolverInput<T> : ReinforcementSolverInput<T>, IBaseRebarGroupSolverInput where T : BaseRebarGroup, new()
    {

        #region Methods
        protected override void PreModifyObject(int i, T rebars)
        {
            rebars.StartPoint = this.StartPoints.ElementAtOrLast(i);
            // A null end point entry is replaced by a new default Point rather than being assigned
            // as null.
            rebars.EndPoint = this.EndPoints.ElementAtOrLast(i) ?? new g3.Point();

            this.ApplyRebarAttributes(i, rebars);

            this.ApplyHookAttributes(i, rebars);

            this.ApplyGroupAttributes(i, rebars);

            base.PreModifyObject(i, rebars);
        }

        private void ApplyRebarAttributes(int i, BaseRebarGroup reinforcement)
        {
            if (this.RebarAttributes == null || !this.RebarAttributes.Any())
            {
                return;
            }

            RebarAttributes attr = this.RebarAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            reinforcement.NumberingSeries = attr.NumberingSeries;
            reinforcement.Name = attr.Name;
            reinforcement.Size = attr.Size;
            reinforcement.Grade = attr.Grade;
            reinforcement.RadiusValues = new ArrayList(attr.RadiusValues);
            reinforcement.Class = attr.Class;
        }

        private void ApplyHookAttributes(int i, BaseRebarGroup reinforcement)
        {
            if (this.HookAttributes == null || !this.HookAttributes.Any())
            {
                return;
            }

            HookAttributes attr = this.HookAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            reinforcement.StartHook = attr.StartHook;
            reinforcement.EndHook = attr.EndHook;
        }

        private void ApplyGroupAttributes(int i, BaseRebarGroup reinforcement)
        {
            if (this.GroupAttributes == null || !this.GroupAttributes.Any())
            {
                return;
            }

            RebarGroupAttributes attr = this.GroupAttributes.ElementAtOrLast(i);
            if (attr == null)
            {
                return;
            }

            reinforcement.Spacings = new ArrayList(attr.Spacings);
            reinforcement.SpacingType = attr.SpacingType;
            reinforcement.ExcludeType = attr.ExcludeType;
        }
        #endregion

        /// <summary>
        /// Picks the stirrup type for index i. If the overrides list has entries, the override is
        /// used, unless its value is not a defined member of the enum; then the group attributes'
        /// type is used. Without overrides, the group attributes' StirrupType is used, and without
        /// those, STIRRUP_TYPE_NONE. For example, an override holding an undefined numeric value
        /// falls back to GroupAttributes for that index, so GroupAttributes must then be non-null
        /// and non-empty, because that path does not check it.
        /// </summary>
        protected Tekla.Structures.Model.RebarGroup.RebarGroupStirrupTypeEnum GetRebarStirrupType(int i)
        {
            Tekla.Structures.Model.RebarGroup.RebarGroupStirrupTypeEnum ret;
            if (GroupStirrupTypeOverrides != null && GroupStirrupTypeOverrides.Any() )
            {
                ret = GroupStirrupTypeOverrides.ElementAtOrLast(i);
                if( !System.Enum.IsDefined(ret.GetType(), ret))
                {
                    ret = GroupAttributes.ElementAtOrLast(i).StirrupType;
                }
            } else if (this.GroupAttributes != null && this.GroupAttributes.Any()) {
                ret = this.GroupAttributes.ElementAtOrLast(i).StirrupType;
            } else {
                ret = Tekla.Structures.Model.RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_NONE;
            }

            return ret;
        }

        #region Interface Implementation
        public IList<g3.Point> StartPoints { get; set; }

        public IList<g3.Point> EndPoints { get; set; }

        public IList<RebarGroupAttributes> GroupAttributes { get; set; }

        public IList<RebarGroup.RebarGroupStirrupTypeEnum > GroupStirrupTypeOverrides { get; set; }

        /// <summary>
        /// Count follows StartPoints here, but all three concrete group classes replace it with the
        /// size of their own polygon lists.
        /// </summary>
        public override int Count
        {
            get
            {
                if (this.StartPoints == null)
                {
                    return 0;
                }

                return this.StartPoints.Count;
            }
        }
        #endregion
    }

    internal class RebarGroupSolverInput : IBaseRebarGroupSolverInput<RebarGroup>
    {
        #region Methods
        protected override void PreModifyObject(int i, RebarGroup rebars)
        {
            // The stirrup type is set first because it decides how many polygons are passed.
            rebars.StirrupType = this.GetRebarStirrupType(i);

            // A closed stirrup uses only the first polygon of group i, so that group needs at
            // least one polygon; any other type passes the whole group.
            if (rebars.StirrupType == RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_CLOSE)
            {
                rebars.Polygons = new ArrayList { this.PolygonGroups[i][0] };
            }
            else
            {
                rebars.Polygons = this.PolygonGroups[i];
            }

            base.PreModifyObject(i, rebars);
        }
        #endregion

        #region Interface Implementation
        public IList<ArrayList> PolygonGroups { get; set; }

        public override int Count
        {
            get
            {
                if (this.PolygonGroups == null)
                {
                    return 0;
                }

                return this.PolygonGroups.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new RebarGroup();
        }
        #endregion
    }

    internal class CurvedRebarGroupSolverInput : IBaseRebarGroupSolverInput<CurvedRebarGroup>
    {
        #region Methods
        protected override void PreModifyObject(int i, CurvedRebarGroup rebars)
        {
            rebars.Polygon = this.Polygons[i];

            base.PreModifyObject(i, rebars);
        }
        #endregion

        #region Interface Implementation
        public IList<Polygon> Polygons { get; set; }

        public override int Count
        {
            get
            {
                if (this.Polygons == null)
                {
                    return 0;
                }

                return this.Polygons.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new CurvedRebarGroup();
        }
        #endregion
    }

    internal class CircleRebarGroupSolverInput : IBaseRebarGroupSolverInput<CircleRebarGroup>
    {

        #region Methods
        protected override void PreModifyObject(int i, CircleRebarGroup rebars)
        {
            rebars.Polygon = this.Polygons[i];

            // Circle groups use their own enum. A closed stirrup maps to closed, and every other
            // result, including NONE when there are no group attributes, maps to custom.
            CircleRebarGroup.CircleRebarGroupStirrupTypeEnum stirrupType = this.GetRebarStirrupType(i) == RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_CLOSE ?
                CircleRebarGroup.CircleRebarGroupStirrupTypeEnum.STIRRUP_TYPE_CLOSE : 
                CircleRebarGroup.CircleRebarGroupStirrupTypeEnum.STIRRUP_TYPE_CUSTOM;
            rebars.StirrupType = stirrupType;

            base.PreModifyObject(i, rebars);
        }
        #endregion

        #region Interface Implementation
        public IList<Polygon> Polygons { get; set; }

        public override int Count
        {
            get
            {
                if (this.Polygons == null)
                {
                    return 0;
                }

                return this.Polygons.Count;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new CircleRebarGroup();
        }
        #endregion
    }
}
