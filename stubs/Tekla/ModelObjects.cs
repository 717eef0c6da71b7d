// Stand-in for the structural CAD program's API: model object kinds (parts, assemblies, components, cuts, control objects, bolts, reinforcement) and their data holders.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Geometry3d;

namespace Tekla.Structures.Model
{
    public partial class Profile { public string ProfileString { get; set; } = ""; }
    public partial class Material { public string MaterialString { get; set; } = ""; }
    public partial class Offset { public double Dx { get; set; } public double Dy { get; set; } public double Dz { get; set; } }
    public partial class DeformingData
    {
        public double Angle { get; set; }
        public double Angle2 { get; set; }
        public double Cambering { get; set; }
        public double Shortening { get; set; }
    }
    public partial class NumberingSeries
    {
        public string Prefix { get; set; }
        public int StartNumber { get; set; }
        public NumberingSeries() { }
        public NumberingSeries(string prefix, int startNumber) { Prefix = prefix; StartNumber = startNumber; }
    }

    public partial class Position
    {
        public enum PlaneEnum { MIDDLE, LEFT, RIGHT }
        public enum RotationEnum { FRONT, TOP, BACK, BELOW }
        public enum DepthEnum { MIDDLE, FRONT, BEHIND }
        public PlaneEnum Plane { get; set; }
        public double PlaneOffset { get; set; }
        public RotationEnum Rotation { get; set; }
        public double RotationOffset { get; set; }
        public DepthEnum Depth { get; set; }
        public double DepthOffset { get; set; }
        public override string ToString() => FormattableString.Invariant($"{Plane}({PlaneOffset}), {Rotation}({RotationOffset}), {Depth}({DepthOffset})");
    }

    public partial class Chamfer
    {
        public enum ChamferTypeEnum { CHAMFER_NONE, CHAMFER_ARC_POINT, CHAMFER_ROUNDING }
        public ChamferTypeEnum Type { get; set; }
        public double X { get; set; }
    }
    public partial class ContourPoint : Point
    {
        public Chamfer Chamfer { get; set; }
        public ContourPoint() { }
        public ContourPoint(Point point, Chamfer chamfer) : base(point) { Chamfer = chamfer; }
    }
    public partial class Contour { public ArrayList ContourPoints { get; set; } = new ArrayList(); }
    public partial class Polygon { public ArrayList Points { get; set; } = new ArrayList(); }

    public partial class Plane
    {
        public Point Origin { get; set; } = new Point();
        public Vector AxisX { get; set; } = new Vector(1, 0, 0);
        public Vector AxisY { get; set; } = new Vector(0, 1, 0);
    }

    public partial interface IAssemblable { Assembly GetAssembly(); }

    public abstract partial class Part : ModelObject, IAssemblable
    {
        public enum CastUnitTypeEnum { PRECAST, CAST_IN_PLACE }
        public Profile Profile { get; set; } = new Profile();
        public Material Material { get; set; } = new Material();
        public string Class { get; set; } = "";
        public string Finish { get; set; } = "";
        public string Name { get; set; } = "";
        public Position Position { get; set; } = new Position();
        public NumberingSeries PartNumber { get; set; } = new NumberingSeries();
        public NumberingSeries AssemblyNumber { get; set; } = new NumberingSeries();
        public CastUnitTypeEnum CastUnitType { get; set; }
        public int PourPhase { get; set; }
        public DeformingData DeformingData { get; set; } = new DeformingData();

        public Solid GetSolid() => new Solid(SolidFaces());
        /// <summary>
        /// Parts that do not override this, such as PolyBeam, LoftedPlate and BentPlate, give a
        /// solid with no faces here, while Tekla Structures computes the solid of every part.
        /// </summary>
        internal virtual List<List<List<Point>>> SolidFaces() => new List<List<List<Point>>>();
        public Assembly GetAssembly() => Assembly.Of(Identifier.ID);
        // Every inserted part starts as the main part of its own assembly.
        internal override void OnInserted() => Assembly.NewFor(Identifier.ID);
        internal override void OnDeleted() => Assembly.Detach(Identifier.ID, false);
        internal override object ReportProperty(string name)
        {
            switch (name)
            {
                case "PROFILE": return Profile.ProfileString;
                case "MATERIAL": return Material.MaterialString;
                case "NAME": return Name;
                case "CLASS": return Class;
                case "FINISH": return Finish;
            }
            return base.ReportProperty(name);
        }
    }

    public partial class Beam : Part
    {
        public enum BeamTypeEnum { BEAM, COLUMN, PANEL, PAD_FOOTING }
        public BeamTypeEnum Type { get; set; }
        public Point StartPoint { get; set; } = new Point();
        public Point EndPoint { get; set; } = new Point();
        public Offset StartPointOffset { get; set; } = new Offset();
        public Offset EndPointOffset { get; set; } = new Offset();
        public Beam() { }
        public Beam(BeamTypeEnum type) { Type = type; }
        public Beam(Point startPoint, Point endPoint) { StartPoint = startPoint; EndPoint = endPoint; }
        public override CoordinateSystem GetCoordinateSystem() => Solid.Axes(StartPoint, EndPoint);
        internal override List<List<List<Point>>> SolidFaces() => Solid.Box(StartPoint, EndPoint, Profile.ProfileString);
        /// <summary>
        /// Measured only between the two input points, so offsets and cuts are ignored, whereas
        /// Tekla Structures reports the length of the part as modelled.
        /// </summary>
        internal override object ReportProperty(string name) =>
            name == "LENGTH" ? new Vector(EndPoint - StartPoint).GetLength() : base.ReportProperty(name);
    }

    public partial class PolyBeam : Part
    {
        public enum PolyBeamTypeEnum { BEAM, COLUMN, PANEL, PAD_FOOTING }
        public PolyBeamTypeEnum Type { get; set; }
        public Contour Contour { get; set; } = new Contour();
        public PolyBeam() { }
        public PolyBeam(PolyBeamTypeEnum type) { Type = type; }
    }

    public partial class ContourPlate : Part
    {
        public enum ContourPlateTypeEnum { PLATE }
        public ContourPlateTypeEnum Type { get; set; }
        public Contour Contour { get; set; } = new Contour();
        internal override List<List<List<Point>>> SolidFaces() => Solid.Prism(Contour.ContourPoints.Cast<Point>().ToList(), Profile.ProfileString);
    }

    public partial class LoftedPlate : Part
    {
        public enum LoftedPlateFaceTypeEnum { LOFTED_PLATE_FINISHED }
        public List<ICurve> BaseCurves { get; set; } = new List<ICurve>();
        public LoftedPlateFaceTypeEnum FaceType { get; set; }
    }

    public partial class ConnectiveGeometry
    {
        internal readonly List<Contour> Legs = new List<Contour>();
        internal readonly List<double> Radii = new List<double>();
        public ConnectiveGeometry(Contour contour) { Legs.Add(contour); }
    }
    public partial class BentPlateGeometrySolver
    {
        // Joins a leg to the geometry; without a radius the bend radius is left at -1 (unset).
        public ConnectiveGeometry AddLeg(ConnectiveGeometry geometry, Contour contour) => AddLeg(geometry, contour, -1);
        public ConnectiveGeometry AddLeg(ConnectiveGeometry geometry, Contour contour, double radius)
        {
            geometry.Legs.Add(contour);
            geometry.Radii.Add(radius);
            return geometry;
        }
    }
    public partial class BentPlate : Part { public ConnectiveGeometry Geometry { get; set; } }

    // Item: a catalog shape placed from start to end point.
    public partial class Brep : Part
    {
        public Point StartPoint { get; set; } = new Point();
        public Point EndPoint { get; set; } = new Point();
        public Offset StartPointOffset { get; set; } = new Offset();
        public Offset EndPointOffset { get; set; } = new Offset();
        public override CoordinateSystem GetCoordinateSystem() => Solid.Axes(StartPoint, EndPoint);
        internal override List<List<List<Point>>> SolidFaces() => Solid.Shape(GetCoordinateSystem(), Profile.ProfileString);
    }

    public partial class Assembly : ModelObject
    {
        public enum AssemblyTypeEnum { ASSEMBLY, CAST_UNIT, BOLT_ASSEMBLY }
        public string Name { get; set; } = "";
        public NumberingSeries AssemblyNumber { get; set; } = new NumberingSeries();

        // Membership lives in the store: assembly id -> main part, secondary parts, sub-assemblies.
        sealed class Members { public int Main, Parent; public readonly List<int> Parts = new List<int>(), Subs = new List<int>(); }
        static readonly Dictionary<int, Members> Registry = new Dictionary<int, Members>();

        Members Data => Registry.TryGetValue(Identifier.ID, out var m) ? m : null;
        internal override void OnInserted() { lock (Model.Sync) Registry[Identifier.ID] = new Members(); }
        internal override void OnDeleted()
        {
            Members m;
            lock (Model.Sync) { m = Data; Registry.Remove(Identifier.ID); }
            if (m == null) return;
            foreach (var id in m.Parts.Concat(new[] { m.Main }).Where(i => i > 0)) NewFor(id);
            lock (Model.Sync) foreach (var s in m.Subs) if (Registry.TryGetValue(s, out var sm)) sm.Parent = 0;
        }
        internal static void NewFor(int partId)
        {
            var a = new Assembly();
            a.Insert();
            lock (Model.Sync) Registry[a.Identifier.ID].Main = partId;
        }
        internal static Assembly Of(int partId)
        {
            int id;
            lock (Model.Sync) id = Registry.FirstOrDefault(kv => kv.Value.Main == partId || kv.Value.Parts.Contains(partId)).Key;
            return Model.Load(id) as Assembly;
        }
        // Takes a part out of its assembly; the assembly is removed once empty. With own, the part gets an assembly of its own.
        internal static void Detach(int partId, bool own)
        {
            Assembly empty = null;
            lock (Model.Sync)
                foreach (var kv in Registry.Where(kv => kv.Value.Main == partId || kv.Value.Parts.Contains(partId)).ToList())
                {
                    var m = kv.Value;
                    m.Parts.Remove(partId);
                    if (m.Main == partId) { m.Main = m.Parts.FirstOrDefault(); m.Parts.Remove(m.Main); }
                    if (m.Main == 0 && m.Subs.Count == 0) { Registry.Remove(kv.Key); empty = Model.Load(kv.Key) as Assembly; }
                }
            empty?.Delete();
            if (own) NewFor(partId);
        }

        ArrayList Load(IEnumerable<int> ids) => new ArrayList(ids.Select(Model.Load).Where(o => o != null).ToList());
        public ModelObject GetMainPart() { lock (Model.Sync) return Data == null || Data.Main == 0 ? null : Model.Load(Data.Main); }
        public ArrayList GetSecondaries() { lock (Model.Sync) return Data == null ? new ArrayList() : Load(Data.Parts.ToList()); }
        public ArrayList GetSubAssemblies() { lock (Model.Sync) return Data == null ? new ArrayList() : Load(Data.Subs.ToList()); }
        public Assembly GetAssembly() { lock (Model.Sync) return Data == null || Data.Parent == 0 ? null : Model.Load(Data.Parent) as Assembly; }
        // a main part of a concrete material makes a cast unit
        public AssemblyTypeEnum GetAssemblyType() =>
            GetMainPart() is Part p && Catalogs.CatalogData.Concrete.Contains(p.Material.MaterialString) ? AssemblyTypeEnum.CAST_UNIT : AssemblyTypeEnum.ASSEMBLY;

        /// <summary>
        /// Membership changes take effect in the registry at once here; in Tekla Structures, Add,
        /// Remove and SetMainPart take effect only after the assembly's Modify is called.
        /// </summary>
        public bool Add(IAssemblable part)
        {
            if (!(part is ModelObject mo) || !mo.Identifier.IsValid() || Data == null) return false;
            lock (Model.Sync) if (Data.Main == mo.Identifier.ID || Data.Parts.Contains(mo.Identifier.ID)) return true;
            Detach(mo.Identifier.ID, false);
            lock (Model.Sync) { if (Data.Main == 0) Data.Main = mo.Identifier.ID; else Data.Parts.Add(mo.Identifier.ID); }
            return true;
        }
        public bool Add(Assembly sub)
        {
            if (sub == null || !sub.Identifier.IsValid() || Data == null || sub.Data == null) return false;
            lock (Model.Sync)
            {
                if (sub.Data.Parent > 0 && Registry.TryGetValue(sub.Data.Parent, out var old)) old.Subs.Remove(sub.Identifier.ID);
                sub.Data.Parent = Identifier.ID;
                Data.Subs.Add(sub.Identifier.ID);
            }
            return true;
        }
        public bool Remove(ModelObject item)
        {
            if (item == null || Data == null) return false;
            int id = item.Identifier.ID;
            lock (Model.Sync)
            {
                if (Data.Subs.Remove(id)) { if (Registry.TryGetValue(id, out var s)) s.Parent = 0; return true; }
                if (Data.Main != id && !Data.Parts.Contains(id)) return false;
            }
            Detach(id, true);
            return true;
        }
        public bool SetMainPart(Part part)
        {
            if (part == null || !part.Identifier.IsValid() || Data == null) return false;
            int id = part.Identifier.ID;
            lock (Model.Sync) if (Data.Main == id) return true;
            lock (Model.Sync) if (!Data.Parts.Contains(id)) { Detach(id, false); }
            lock (Model.Sync)
            {
                Data.Parts.Remove(id);
                if (Data.Main > 0) Data.Parts.Insert(0, Data.Main);
                Data.Main = id;
            }
            return true;
        }
    }

    public abstract partial class PourObject : ModelObject
    {
        /// <summary>
        /// Always an empty enumeration here, whereas Tekla Structures enumerates the parts that
        /// belong to the pour object.
        /// </summary>
        public ModelObjectEnumerator GetParts() => new ModelObjectEnumerator(new List<ModelObject>());
        /// <summary>
        /// Built from null rather than from the pour's geometry, while Tekla Structures returns the
        /// solid of the pour.
        /// </summary>
        public Solid GetSolid() => new Solid(null);
    }

    public abstract partial class BaseWeld : ModelObject { public Solid GetSolid() => new Solid(null); }

    // Components: attributes and inputs are kept; no connection logic runs, so they make no children.
    public abstract partial class BaseComponent : ModelObject
    {
        public string Name { get; set; } = "";
        public int Number { get; set; }
        internal Dictionary<string, object> Attributes = new Dictionary<string, object>();
        // No attribute files exist in the stand-in; "standard" always loads and resets the attributes.
        public bool LoadAttributesFromFile(string filename)
        {
            if (filename != "standard") return false;
            Attributes = new Dictionary<string, object>();
            return true;
        }
        public bool SetAttribute(string name, string value) { Attributes[name] = value; return true; }
        public bool SetAttribute(string name, int value) { Attributes[name] = value; return true; }
        public bool SetAttribute(string name, double value) { Attributes[name] = value; return true; }
        bool Get<T>(string name, ref T value)
        {
            if (!Attributes.TryGetValue(name, out var v) || !(v is T t)) return false;
            value = t;
            return true;
        }
        public bool GetAttribute(string name, ref string value) => Get(name, ref value);
        public bool GetAttribute(string name, ref int value) => Get(name, ref value);
        public bool GetAttribute(string name, ref double value) => Get(name, ref value);
    }

    public partial class InputItem
    {
        public enum InputTypeEnum { INPUT_1_OBJECT, INPUT_N_OBJECTS, INPUT_1_POINT, INPUT_2_POINTS, INPUT_POLYGON }
        readonly InputTypeEnum _type;
        readonly object _data;
        internal InputItem(InputTypeEnum type, object data) { _type = type; _data = data; }
        public InputTypeEnum GetInputType() => _type;
        public object GetData() => _data;
    }

    public partial class ComponentInput : IEnumerable
    {
        readonly List<InputItem> _items = new List<InputItem>();
        public int Count => _items.Count;
        bool Add(InputItem.InputTypeEnum t, object d) { _items.Add(new InputItem(t, d)); return true; }
        public bool AddInputObject(ModelObject o) => Add(InputItem.InputTypeEnum.INPUT_1_OBJECT, o);
        public bool AddInputObjects(ArrayList objects) => Add(InputItem.InputTypeEnum.INPUT_N_OBJECTS, objects);
        public bool AddOneInputPosition(Point p) => Add(InputItem.InputTypeEnum.INPUT_1_POINT, p);
        public bool AddTwoInputPositions(Point p1, Point p2) => Add(InputItem.InputTypeEnum.INPUT_2_POINTS, new ArrayList { p1, p2 });
        public bool AddInputPolygon(Polygon polygon) => Add(InputItem.InputTypeEnum.INPUT_POLYGON, polygon.Points);
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public partial class Component : BaseComponent
    {
        ComponentInput _input = new ComponentInput();
        public bool SetComponentInput(ComponentInput input) { _input = input; return true; }
        public ComponentInput GetComponentInput() => _input;
    }

    public partial class Connection : BaseComponent
    {
        ModelObject _primary;
        ArrayList _secondaries = new ArrayList();
        public PositionTypeEnum PositionType { get; set; }
        public AutoDirectionTypeEnum AutoDirectionType { get; set; }
        public bool SetPrimaryObject(ModelObject o) { _primary = o; return true; }
        public ModelObject GetPrimaryObject() => _primary;
        public bool SetSecondaryObjects(ArrayList objects) { _secondaries = objects; return true; }
        public ArrayList GetSecondaryObjects() => _secondaries;
    }

    public partial class Detail : BaseComponent
    {
        ModelObject _primary;
        Point _reference;
        public DetailTypeEnum DetailType { get; set; }
        public PositionTypeEnum PositionType { get; set; }
        public AutoDirectionTypeEnum AutoDirectionType { get; set; }
        public bool SetPrimaryObject(ModelObject o) { _primary = o; return true; }
        public ModelObject GetPrimaryObject() => _primary;
        public bool SetReferencePoint(Point p) { _reference = p; return true; }
        public Point GetReferencePoint() => _reference;
    }

    public partial class Seam : BaseComponent
    {
        ModelObject _primary;
        ArrayList _secondaries = new ArrayList();
        Polygon _polygon = new Polygon();
        public AutoDirectionTypeEnum AutoDirectionType { get; set; }
        public bool SetPrimaryObject(ModelObject o) { _primary = o; return true; }
        public ModelObject GetPrimaryObject() => _primary;
        public bool SetSecondaryObjects(ArrayList objects) { _secondaries = objects; return true; }
        public ArrayList GetSecondaryObjects() => _secondaries;
        public bool SetInputPolygon(Polygon polygon) { _polygon = polygon; return true; }
        public Polygon GetInputPolygon() => _polygon;
    }

    public partial class CustomPart : BaseComponent
    {
        Point _start, _end;
        public Position Position { get; set; } = new Position();
        public bool SetInputPositions(Point start, Point end) { _start = start; _end = end; return true; }
        public bool GetStartAndEndPositions(ref Point start, ref Point end)
        {
            if (_start == null) return false;
            start = _start; end = _end;
            return true;
        }
    }

    public abstract partial class Boolean : ModelObject
    {
        public ModelObject Father { get; set; }
        internal override ModelObject FatherObject => Father;
    }
    public partial class BooleanPart : Boolean { public Part OperativePart { get; set; } }
    public partial class CutPlane : Boolean { public Plane Plane { get; set; } = new Plane(); }
    public partial class Fitting : Boolean { public Plane Plane { get; set; } = new Plane(); }

    public enum ControlObjectColorEnum { GREEN }
    public enum ControlObjectLineType { SolidLine, DASHED }

    public partial class ControlPoint : ModelObject
    {
        public Point Point { get; set; } = new Point();
        public ControlPoint() { }
        public ControlPoint(Point point) { Point = point; }
    }

    public partial class ControlLine : ModelObject
    {
        public enum ControlLineColorEnum { GREEN }
        // Callers set the colour from either colour enum; both name the same colours.
        public partial struct LineColor
        {
            internal int Value;
            public static implicit operator LineColor(ControlObjectColorEnum c) => new LineColor { Value = (int)c };
            public static implicit operator LineColor(ControlLineColorEnum c) => new LineColor { Value = (int)c };
            public override string ToString() => ((ControlLineColorEnum)Value).ToString();
        }
        public LineSegment Line { get; set; } = new LineSegment();
        public LineColor Color { get; set; }
        public double Extension { get; set; }
        public bool IsMagnetic { get; set; }
        public ControlObjectLineType LineType { get; set; }
        public ControlLine() { }
        public ControlLine(LineSegment line, bool isMagnetic) { Line = line; IsMagnetic = isMagnetic; }
    }

    public partial class ControlCircle : ModelObject
    {
        public Point Point1 { get; set; } = new Point();
        public Point Point2 { get; set; } = new Point();
        public Point Point3 { get; set; } = new Point();
        public ControlObjectColorEnum Color { get; set; }
        public ControlObjectLineType LineType { get; set; }
    }

    public partial class ControlArc : ModelObject
    {
        public Arc Geometry { get; set; }
        public ControlObjectColorEnum Color { get; set; }
        public ControlObjectLineType LineType { get; set; }
    }

    public partial class ControlPolycurve : ModelObject
    {
        public Polycurve Geometry { get; set; } = new Polycurve();
        public ControlObjectColorEnum Color { get; set; }
        public ControlObjectLineType LineType { get; set; }
    }

    public partial class ControlPlane : ModelObject { public Plane Plane { get; set; } = new Plane(); }

    public partial class Grid : ModelObject
    {
        public string CoordinateX { get; set; } = "";
        public string CoordinateY { get; set; } = "";
        public string CoordinateZ { get; set; } = "";
        public string LabelX { get; set; } = "";
        public string LabelY { get; set; } = "";
        public string LabelZ { get; set; } = "";
    }

    public partial class SurfaceTreatment : ModelObject
    {
        public enum SurfaceTypeEnum { FINISH_1 }
        public enum SurfaceColorEnum { COL0 }
        public Part Father { get; set; }
        internal override ModelObject FatherObject => Father;
        public Contour Polygon { get; set; } = new Contour();
        public Point StartPoint { get; set; } = new Point();
        public Point EndPoint { get; set; } = new Point();
        public string Name { get; set; } = "";
        public SurfaceTypeEnum Type { get; set; }
        public double Thickness { get; set; }
        public SurfaceColorEnum Color { get; set; }
    }

    public partial class SurfaceObject : ModelObject { public FacetedBrep Polymesh { get; set; } }

    public abstract partial class BoltGroup : ModelObject
    {
        public enum BoltTypeEnum { BOLT_TYPE_WORKSHOP }
        public enum BoltThreadInMaterialEnum { THREAD_IN_MATERIAL_YES }
        ArrayList _others = new ArrayList();
        public Point FirstPosition { get; set; } = new Point();
        public Point SecondPosition { get; set; } = new Point();
        public Part PartToBoltTo { get; set; }
        public Part PartToBeBolted { get; set; }
        public ArrayList OtherPartsToBolt => new ArrayList(_others);
        public bool AddOtherPartToBolt(Part part) { _others.Add(part); return true; }
        public bool RemoveOtherPartToBolt(Part part)
        {
            int i = _others.Cast<Part>().ToList().FindIndex(p => ReferenceEquals(p, part) || p.Identifier.Equals(part.Identifier));
            if (i < 0) return false;
            _others.RemoveAt(i);
            return true;
        }
        public double BoltSize { get; set; }
        public double Tolerance { get; set; }
        public string BoltStandard { get; set; } = "";
        public BoltTypeEnum BoltType { get; set; }
        public double CutLength { get; set; }
        public double Length { get; set; }
        public double ExtraLength { get; set; }
        public BoltThreadInMaterialEnum ThreadInMaterial { get; set; }
        public bool Bolt { get; set; }
        public bool Washer1 { get; set; }
        public bool Washer2 { get; set; }
        public bool Washer3 { get; set; }
        public bool Nut1 { get; set; }
        public bool Nut2 { get; set; }
        public bool Hole1 { get; set; }
        public bool Hole2 { get; set; }
        public bool Hole3 { get; set; }
        public bool Hole4 { get; set; }
        public bool Hole5 { get; set; }
        /// <summary>
        /// Built from null rather than from the bolts' geometry, while Tekla Structures returns the
        /// solid of the bolt group.
        /// </summary>
        public Solid GetSolid() => new Solid(null);
    }

    public partial class BoltArray : BoltGroup
    {
        readonly List<double> _x = new List<double>(), _y = new List<double>();
        public bool AddBoltDistX(double d) { _x.Add(d); return true; }
        public bool AddBoltDistY(double d) { _y.Add(d); return true; }
        public bool RemoveBoltDistX(int i) { if (i < 0 || i >= _x.Count) return false; _x.RemoveAt(i); return true; }
        public bool RemoveBoltDistY(int i) { if (i < 0 || i >= _y.Count) return false; _y.RemoveAt(i); return true; }
        public int GetBoltDistXCount() => _x.Count;
        public int GetBoltDistYCount() => _y.Count;
    }

    public partial class RebarHookData
    {
        public enum RebarHookShapeEnum { CUSTOM_HOOK }
        public RebarHookShapeEnum Shape { get; set; }
        public double Angle { get; set; }
        public double Radius { get; set; }
        public double Length { get; set; }
    }

    public abstract partial class Reinforcement : ModelObject
    {
        public enum RebarOffsetTypeEnum { OFFSET_TYPE_COVER_THICKNESS, OFFSET_TYPE_LEG_LENGTH }
        public ModelObject Father { get; set; }
        internal override ModelObject FatherObject => Father;
        public ArrayList OnPlaneOffsets { get; set; } = new ArrayList();
        public double FromPlaneOffset { get; set; }
        public RebarOffsetTypeEnum StartPointOffsetType { get; set; }
        public double StartPointOffsetValue { get; set; }
        public RebarOffsetTypeEnum EndPointOffsetType { get; set; }
        public double EndPointOffsetValue { get; set; }
        public NumberingSeries NumberingSeries { get; set; } = new NumberingSeries();
        public string Name { get; set; } = "";
        public string Size { get; set; } = "";
        public string Grade { get; set; } = "";
        public ArrayList RadiusValues { get; set; } = new ArrayList();
        public int Class { get; set; }
        public RebarHookData StartHook { get; set; } = new RebarHookData();
        public RebarHookData EndHook { get; set; } = new RebarHookData();
        /// <summary>
        /// Built from null rather than from the bars' geometry, while Tekla Structures returns the
        /// solid of the reinforcement.
        /// </summary>
        public Solid GetSolid() => new Solid(null);
    }

    public partial class SingleRebar : Reinforcement { public Polygon Polygon { get; set; } = new Polygon(); }

    public abstract partial class BaseRebarGroup : Reinforcement
    {
        public enum RebarGroupSpacingTypeEnum { SPACING_TYPE_EXACT_SPACINGS, SPACING_TYPE_EXACT_NUMBER, SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH }
        public enum ExcludeTypeEnum { EXCLUDE_TYPE_NONE }
        public Point StartPoint { get; set; } = new Point();
        public Point EndPoint { get; set; } = new Point();
        public double StartFromPlaneOffset { get; set; }
        public double EndFromPlaneOffset { get; set; }
        public ArrayList Spacings { get; set; } = new ArrayList();
        public RebarGroupSpacingTypeEnum SpacingType { get; set; }
        public ExcludeTypeEnum ExcludeType { get; set; }
    }

    public partial class RebarGroup : BaseRebarGroup
    {
        public enum RebarGroupStirrupTypeEnum { STIRRUP_TYPE_NONE, STIRRUP_TYPE_POLYGONAL, STIRRUP_TYPE_CLOSE, STIRRUP_TYPE_SPIRAL, STIRRUP_TYPE_TAPERED_CURVED }
        public ArrayList Polygons { get; set; } = new ArrayList();
        public RebarGroupStirrupTypeEnum StirrupType { get; set; }
    }

    public partial class CurvedRebarGroup : BaseRebarGroup { public Polygon Polygon { get; set; } = new Polygon(); }

    public partial class CircleRebarGroup : BaseRebarGroup
    {
        public enum CircleRebarGroupStirrupTypeEnum { STIRRUP_TYPE_CLOSE, STIRRUP_TYPE_CUSTOM }
        public Polygon Polygon { get; set; } = new Polygon();
        public CircleRebarGroupStirrupTypeEnum StirrupType { get; set; }
    }

    public partial class RebarMesh : BaseRebarGroup
    {
        public enum RebarMeshTypeEnum { }
        public enum RebarMeshSpacingMethodEnum { }
        public enum RebarMeshCrossBarLocationEnum { }
    }

    public partial class RebarSet : ModelObject { }
}

namespace Tekla.Structures.Model.Operations
{
    public static partial class Operation
    {
        // Bends two plates into one: the first part's contour (or bent geometry) gets the second plate's contour as a new leg.
        public static BentPlate CreateBentPlateByParts(Part first, Part second)
        {
            var geometry = first is BentPlate b && b.Geometry != null ? b.Geometry
                : first is ContourPlate p1 ? new ConnectiveGeometry(p1.Contour) : null;
            if (geometry == null || !(second is ContourPlate p2)) return null;
            return new BentPlate { Geometry = new BentPlateGeometrySolver().AddLeg(geometry, p2.Contour), Profile = first.Profile, Material = first.Material, Name = first.Name, Class = first.Class };
        }
    }
}
