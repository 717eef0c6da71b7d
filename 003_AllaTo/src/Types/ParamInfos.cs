/*
 * Holds the fixed texts that Grasshopper shows for this plug-in: a name, nickname and description
 * for each component, input and output, kept as shared GH_InstanceDescription objects. Component
 * entries also set a Category from VersionSpecificConstants.TabHeading and a SubCategory from the
 * nested TabHeadings class, which together decide the ribbon tab and panel they appear in. Input
 * and output entries set only the three texts. All fields are static readonly and are built in the
 * order written when the class is first used, so one failing initializer makes the whole class
 * unusable. The class holds data only and has no methods.
 */
using System;
using System.Linq;
using Grasshopper.Kernel;
using AllaTo.Tools;

namespace AllaTo.Types
{
    /// <summary>
    /// Each field is one object shared by every reader; readonly only stops the field itself from
    /// being reassigned, not the Name, NickName or Description properties from being set, so
    /// changing one in place changes it for every component that reads it.
    /// </summary>
    public static class ParamInfos
    {
        #region Component instance names
        /// <summary>
        /// Component entries set Category and SubCategory as well as the texts; the same Name can
        /// appear under two subcategories, as Beam, Beam 2Pt, Column and Item do under Steel and
        /// Concrete, so the subcategory and description are what tell such pairs apart.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSteelBeamComponent = new GH_InstanceDescription() { Name = "Beam", NickName = "Beam", Description = "Creates a steel beam in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        /// <summary>
        /// Shares NickName Beam2Pt with the concrete Beam 2Pt entry; only SubCategory and
        /// Description differ.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSteelBeam2PtComponent = new GH_InstanceDescription() { Name = "Beam 2Pt", NickName = "Beam2Pt", Description = "Creates a steel beam in Tekla Structures from two points", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreateSteelColumnComponent = new GH_InstanceDescription() { Name = "Column", NickName = "Column", Description = "Creates a steel column in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreatePlateComponent = new GH_InstanceDescription() { Name = "Plate", NickName = "Plate", Description = "Creates a steel plate in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreateBentPlateComponent = new GH_InstanceDescription() { Name = "Bent Plate", NickName = "BPlate", Description = "Creates a bent steel plate in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreateItemComponent = new GH_InstanceDescription() { Name = "Item", NickName = "Item", Description = "Creates a steel item in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreateBoltComponent = new GH_InstanceDescription() { Name = "Bolt", NickName = "Bolt", Description = "Creates a bolt array in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Steel };
        public static readonly GH_InstanceDescription CreateConcreteBeamComponent = new GH_InstanceDescription() { Name = "Beam", NickName = "Beam", Description = "Creates a concrete beam in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        public static readonly GH_InstanceDescription CreateConcreteBeam2PtComponent = new GH_InstanceDescription() { Name = "Beam 2Pt", NickName = "Beam2Pt", Description = "Creates a concrete beam in Tekla Structures from two points", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        public static readonly GH_InstanceDescription CreateConcreteColumnComponent = new GH_InstanceDescription() { Name = "Column", NickName = "Column", Description = "Creates a concrete column in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        public static readonly GH_InstanceDescription CreatePanelComponent = new GH_InstanceDescription() { Name = "Panel", NickName = "Panel", Description = "Creates a concrete panel in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        public static readonly GH_InstanceDescription CreateSlabComponent = new GH_InstanceDescription() { Name = "Slab", NickName = "Slab", Description = "Creates a concrete slab in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        public static readonly GH_InstanceDescription CreateConcreteItemComponent = new GH_InstanceDescription() { Name = "Item", NickName = "Item", Description = "Creates a concrete item in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        /// <summary>
        /// SubCategory alone decides the panel, so Extrude Beams shows among the Concrete entries.
        /// </summary>
        public static readonly GH_InstanceDescription ExtrudeBeamsComponent = new GH_InstanceDescription() { Name = "Extrude Beams", NickName = "Extr", Description = "Inserts consecutive beams between each input point in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Concrete };
        /// <summary>
        /// The Edit group uses short nicknames (PaCut, PlCut, C, F) where the Steel and Concrete
        /// groups mostly repeat the full name.
        /// </summary>
        public static readonly GH_InstanceDescription BooleanPartComponent = new GH_InstanceDescription() { Name = "Part Cut", NickName = "PaCut", Description = "Cuts a part with another part", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        public static readonly GH_InstanceDescription CutPlaneComponent = new GH_InstanceDescription() { Name = "Plane Cut", NickName = "PlCut", Description = "Cuts a part with a plane", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        public static readonly GH_InstanceDescription EdgeChamferComponent = new GH_InstanceDescription() { Name = "Edge Chamfer", NickName = "C", Description = "Creates an edge chamfer for a part", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        public static readonly GH_InstanceDescription FittingComponent = new GH_InstanceDescription() { Name = "Fitting", NickName = "F", Description = "Fits the end of the part to a plane", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        /// <summary>
        /// Name Component is shared with ComponentCatalogComponent under Attributes; only their
        /// nicknames (Component and Com) and subcategories differ.
        /// </summary>
        public static readonly GH_InstanceDescription CreateComponentComponent = new GH_InstanceDescription() { Name = "Component", NickName = "Component", Description = "Creates a component, connection or detail in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        public static readonly GH_InstanceDescription CreateGridComponent = new GH_InstanceDescription() { Name = "Grid", NickName = "Grid", Description = "Creates a grid in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        public static readonly GH_InstanceDescription CreatePointComponent = new GH_InstanceDescription() { Name = "Tekla Point", NickName = "Point", Description = "Creates a point in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Edit };
        /// <summary>
        /// For Part Attributes, Position and Numbering Attributes the Description repeats the Name,
        /// so it adds nothing beyond the title.
        /// </summary>
        public static readonly GH_InstanceDescription PartAttributesComponent = new GH_InstanceDescription() { Name = "Part Attributes", NickName = "PartAttr", Description = "Part Attributes", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription PositionComponent = new GH_InstanceDescription() { Name = "Position", NickName = "Pos", Description = "Position", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription NumberingSeriesComponent = new GH_InstanceDescription() { Name = "Numbering Attributes", NickName = "Numbering", Description = "Numbering Attributes", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription ProfileCatalogComponent = new GH_InstanceDescription() { Name = "Profile", NickName = "Prof", Description = "Tekla Profile Catalog", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription MaterialCatalogComponent = new GH_InstanceDescription() { Name = "Material", NickName = "Mat", Description = "Tekla Material Catalog", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription ShapeCatalogComponent = new GH_InstanceDescription() { Name = "Shape", NickName = "Shp", Description = "Tekla Shape Catalog", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        public static readonly GH_InstanceDescription ComponentCatalogComponent = new GH_InstanceDescription() { Name = "Component", NickName = "Com", Description = "Tekla Component Catalog", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        /// <summary>
        /// Its text says the inputs are variable; the ComponentInput and ComponentInputInput
        /// entries below refer back to this component by name.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentInputComponent = new GH_InstanceDescription() { Name = "Component Input", NickName = "CIn", Description = "Creates input for plugins from Tekla objects, points and polygons. Variable input parameters.", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Attributes };
        /// <summary>
        /// NickName Beam matches both Beam creation components, so the nickname alone does not tell
        /// Get Beam apart from them.
        /// </summary>
        public static readonly GH_InstanceDescription GetBeamComponent = new GH_InstanceDescription() { Name = "Get Beam", NickName = "Beam", Description = "Extracts information from a beam in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Input };
        public static readonly GH_InstanceDescription GetPlateComponent = new GH_InstanceDescription() { Name = "Get Plate or Slab", NickName = "Plate", Description = "Extracts information from a plate or slab in Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Input };
        public static readonly GH_InstanceDescription GetPointComponent = new GH_InstanceDescription() { Name = "Get Tekla Point", NickName = "Point", Description = "Extracts a point from Tekla Structures", Category = VersionSpecificConstants.TabHeading, SubCategory = TabHeadings.Input };

        /// <summary>
        /// These two set no Category or SubCategory, unlike the entries above, so they place
        /// nothing on the ribbon and describe a setting only; AsyncOutput below tells users to set
        /// Run in background to false, so its text relies on this Name staying as it is.
        /// </summary>
        public static readonly GH_InstanceDescription RunInBackground = new GH_InstanceDescription() { Name = "Run in background", NickName = "Background", Description = "Updates the Tekla model in the background for better responsiveness in Grasshopper." };
        /// <summary>
        /// Like the entry above it has no category, only the three texts.
        /// </summary>
        public static readonly GH_InstanceDescription BakeToTekla = new GH_InstanceDescription() { Name = "Bake to Tekla", NickName = "Bake", Description = "Create an independent copy of the model object in Tekla Structures." };
        #endregion

        #region Plugin input
        /// <summary>
        /// Input entries set only Name, NickName and Description. Nicknames repeat across them (P
        /// for Point, Points, Plane and PlaneOffset; C for Curve, Class and OperativePart), so a
        /// component using two such entries shows two inputs with the same nickname.
        /// </summary>
        public static readonly GH_InstanceDescription Point = new GH_InstanceDescription() { Name = "Point", NickName = "P", Description = "Point" };
        public static readonly GH_InstanceDescription Points = new GH_InstanceDescription() { Name = "Points", NickName = "P", Description = "Points" };
        public static readonly GH_InstanceDescription StartPoint = new GH_InstanceDescription() { Name = "Start Point", NickName = "A", Description = "Start Point" };
        public static readonly GH_InstanceDescription EndPoint = new GH_InstanceDescription() { Name = "End Point", NickName = "B", Description = "End Point" };
        /// <summary>
        /// Name is Line although the text also allows a point; the Description is the only place
        /// that choice is explained.
        /// </summary>
        public static readonly GH_InstanceDescription ItemPointOrLine = new GH_InstanceDescription() { Name = "Line", NickName = "L", Description = "Item insertion point, or insertion line (to set the direction as well)." };
        public static readonly GH_InstanceDescription Curve = new GH_InstanceDescription() { Name = "Curve", NickName = "C", Description = "Curve" };
        public static readonly GH_InstanceDescription Boundary = new GH_InstanceDescription() { Name = "Boundary", NickName = "B", Description = "Boundary" };
        public static readonly GH_InstanceDescription Plane = new GH_InstanceDescription() { Name = "Plane", NickName = "P", Description = "Plane" };
        /// <summary>
        /// The text states that Geometry overrides any shape profile; the text itself enforces
        /// nothing, so it must be kept in line with how the input is actually used.
        /// </summary>
        public static readonly GH_InstanceDescription ItemGeometry = new GH_InstanceDescription() { Name = "Geometry", NickName = "G", Description = "Item Geometry. This input will override any shape profile input." };
        public static readonly GH_InstanceDescription PartAttributes = new GH_InstanceDescription() { Name = "Attributes", NickName = "At", Description = "Part Attributes" };
        public static readonly GH_InstanceDescription Position = new GH_InstanceDescription() { Name = "Position", NickName = "Po", Description = "Position" };
        public static readonly GH_InstanceDescription NumberingAttributes = new GH_InstanceDescription() { Name = "Numbering", NickName = "Nr", Description = "Numbering Attributes" };
        /// <summary>
        /// The \n escapes split the text into an instruction line, a blank line, a heading and
        /// three example lines, ending with a newline; the escaped quotes reach the user as plain
        /// double quotes around the string value.
        /// </summary>
        public static readonly GH_InstanceDescription UDA = new GH_InstanceDescription() { Name = "UDA", NickName = "U", Description = "User-defined attributes. Add each UDA on its own line or separate them with a semicolon.\n\nSyntax example:\nMyStringUDA \"my user text\"\nMyIntegerUDA 3\nMyFloatUDA 12.5\n" };
        /// <summary>
        /// Unlike every other Description here this one is computed: EnumHelpers.EnumToString runs
        /// on BeamExtruderSolverInput.FittingTypeEnum while ParamInfos is being initialized, so if
        /// that call throws, the type initializer fails and every ParamInfos field becomes
        /// unreachable, not only this one.
        /// </summary>
        public static readonly GH_InstanceDescription FittingType = new GH_InstanceDescription() { Name = "Fitting Type", NickName = "F", Description = "Fitting type: " + EnumHelpers.EnumToString<BeamExtruderSolverInput.FittingTypeEnum>() };
        public static readonly GH_InstanceDescription AssemblyNumber = new GH_InstanceDescription() { Name = "Assembly Number", NickName = "ANo", Description = "Assembly Number" };
        public static readonly GH_InstanceDescription AssemblyNumberPrefix = new GH_InstanceDescription() { Name = "Assembly Prefix", NickName = "ANoP", Description = "Assembly Number Prefix" };
        public static readonly GH_InstanceDescription AssemblyNumberStartNumber = new GH_InstanceDescription() { Name = "Assembly Start Number", NickName = "ANoS", Description = "Assembly Number Start Number" };
        /// <summary>
        /// The text points the user to a right-click menu rather than to a typed value.
        /// </summary>
        public static readonly GH_InstanceDescription CastUnitType = new GH_InstanceDescription() { Name = "Cast Unit Type", NickName = "CU", Description = "Right-click to set Cast Unit type" };
        public static readonly GH_InstanceDescription Class = new GH_InstanceDescription() { Name = "Class", NickName = "C", Description = "Class" };
        public static readonly GH_InstanceDescription DeformingData = new GH_InstanceDescription() { Name = "Deforming Data", NickName = "D", Description = "Deforming Data" };
        /// <summary>
        /// The four Deforming Data entries extend the D nickname of DeformingData with A, A2, C and
        /// S.
        /// </summary>
        public static readonly GH_InstanceDescription DeformingDataAngle = new GH_InstanceDescription() { Name = "Deforming Data Angle", NickName = "DA", Description = "Deforming Data Angle" };
        public static readonly GH_InstanceDescription DeformingDataAngle2 = new GH_InstanceDescription() { Name = "Deforming Data Angle2", NickName = "DA2", Description = "Deforming Data Angle2" };
        public static readonly GH_InstanceDescription DeformingDataCambering = new GH_InstanceDescription() { Name = "Deforming Data Cambering", NickName = "DC", Description = "Deforming Data Cambering" };
        public static readonly GH_InstanceDescription DeformingDataShortening = new GH_InstanceDescription() { Name = "Deforming Data Shortening", NickName = "DS", Description = "Deforming Data Shortening" };
        public static readonly GH_InstanceDescription Finish = new GH_InstanceDescription() { Name = "Finish", NickName = "F", Description = "Finish" };
        public static readonly GH_InstanceDescription Material = new GH_InstanceDescription() { Name = "Material", NickName = "M", Description = "Material" };
        /// <summary>
        /// Inside each object initializer, Name = binds to the GH_InstanceDescription property of
        /// the object being created, not to this static field, so the field name Name does not
        /// clash with the property it sets.
        /// </summary>
        public static readonly GH_InstanceDescription Name = new GH_InstanceDescription() { Name = "Name", NickName = "N", Description = "Name" };
        /// <summary>
        /// Part and assembly numbering entries share one pattern: NickName PNo or ANo, with a
        /// trailing P for Prefix and S for Start Number.
        /// </summary>
        public static readonly GH_InstanceDescription PartNumber = new GH_InstanceDescription() { Name = "Part Number", NickName = "PNo", Description = "Part Number" };
        public static readonly GH_InstanceDescription PartNumberPrefix = new GH_InstanceDescription() { Name = "Part Prefix", NickName = "PNoP", Description = "Part Number Prefix" };
        public static readonly GH_InstanceDescription PartNumberStartNumber = new GH_InstanceDescription() { Name = "Part Start Number", NickName = "PNoS", Description = "Part Number Start Number" };
        public static readonly GH_InstanceDescription Phase = new GH_InstanceDescription() { Name = "Phase", NickName = "Ph", Description = "Phase" };
        /// <summary>
        /// The three offset entries use short Names; Plane and its NickName P match the Plane entry
        /// above exactly, so only the Description tells them apart.
        /// </summary>
        public static readonly GH_InstanceDescription DepthOffset = new GH_InstanceDescription() { Name = "Depth", NickName = "D", Description = "Position Depth Offset" };
        public static readonly GH_InstanceDescription PlaneOffset = new GH_InstanceDescription() { Name = "Plane", NickName = "P", Description = "Position Plane Offset" };
        public static readonly GH_InstanceDescription RotationOffset = new GH_InstanceDescription() { Name = "Rotation", NickName = "R", Description = "Position Rotation Offset" };
        public static readonly GH_InstanceDescription PourPhase = new GH_InstanceDescription() { Name = "Pour Phase", NickName = "Pour", Description = "Pour Phase" };
        public static readonly GH_InstanceDescription Profile = new GH_InstanceDescription() { Name = "Profile", NickName = "Pr", Description = "Profile" };
        public static readonly GH_InstanceDescription Shape = new GH_InstanceDescription() { Name = "Shape", NickName = "S", Description = "Shape" };
        /// <summary>
        /// Takes name and number in one string with a semicolon between them, while ComponentName
        /// and ComponentNumber below give them as separate inputs; this entry and Name both use
        /// Name "Name" and NickName N.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentItem = new GH_InstanceDescription() { Name = "Name", NickName = "N", Description = "Component name and/or number, separated by a semicolon. Example: LayoutPointPlugin; -100000" };
        public static readonly GH_InstanceDescription ComponentName = new GH_InstanceDescription() { Name = "CName", NickName = "N", Description = "Component name" };
        public static readonly GH_InstanceDescription ComponentNumber = new GH_InstanceDescription() { Name = "CNumber", NickName = "Nr", Description = "Component number" };
        public static readonly GH_InstanceDescription AttributeFile = new GH_InstanceDescription() { Name = "Attribute File", NickName = "A", Description = "Name of component attribute file (without extension)" };
        /// <summary>
        /// Uses the same line-or-semicolon layout as UDA, with the escaped quotes and \n breaks
        /// working the same way.
        /// </summary>
        public static readonly GH_InstanceDescription Attributes = new GH_InstanceDescription() { Name = "Attributes", NickName = "A", Description = "Component attributes. Add each attribute on its own line or separate them with a semicolon.\n\nSyntax example:\nprefix_pos \"p\"\nnut1 1\ncdist1 -200.0\n" };
        public static readonly GH_InstanceDescription MainPart = new GH_InstanceDescription() { Name = "Main Part", NickName = "M", Description = "Main Part" };
        public static readonly GH_InstanceDescription SecondaryPartOrParts = new GH_InstanceDescription() { Name = "Secondary Part(s)", NickName = "S", Description = "Secondary Part or Parts" };
        public static readonly GH_InstanceDescription PointOrPoints = new GH_InstanceDescription() { Name = "Point(s)", NickName = "P", Description = "Input Points" };
        /// <summary>
        /// CIn is the NickName of both this entry and ComponentInputComponent, and its text names
        /// that component as the source of the input.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentInput = new GH_InstanceDescription() { Name = "Component Input", NickName = "CIn", Description = "Custom plugin input. Use the Component Input component to create input from Tekla objects and points." };
        public static readonly GH_InstanceDescription ComponentInputInput = new GH_InstanceDescription() { Name = "Input", NickName = "I", Description = "Tekla objects or points/polygons/curves for plugin input" };
        /// <summary>
        /// CuttingFatherPart is the part being cut or fitted and OperativePart the one that cuts;
        /// the two entries below refer to that cutting part and to the cut plane.
        /// </summary>
        public static readonly GH_InstanceDescription CuttingFatherPart = new GH_InstanceDescription() { Name = "Part", NickName = "P", Description = "Part to be cut or fitted" };
        public static readonly GH_InstanceDescription OperativePart = new GH_InstanceDescription() { Name = "Cutting Part", NickName = "C", Description = "Cutting (operative) part" };
        public static readonly GH_InstanceDescription DeleteOperativePart = new GH_InstanceDescription() { Name = "Delete", NickName = "D", Description = "Delete the cutting (operative) part after cut operation" };
        public static readonly GH_InstanceDescription FlipPlane = new GH_InstanceDescription() { Name = "Flip", NickName = "F", Description = "Flip the cut plane to change the side to remove" };
        #endregion

        #region Output
        /// <summary>
        /// The first two output entries are generic; the rest each name one kind of Tekla
        /// Structures object.
        /// </summary>
        public static readonly GH_InstanceDescription Output = new GH_InstanceDescription() { Name = "Output", NickName = "O", Description = "Output" };
        /// <summary>
        /// Name Disabled and the text refer to the Run in background setting by its Name, so
        /// renaming RunInBackground leaves this text out of date.
        /// </summary>
        public static readonly GH_InstanceDescription AsyncOutput = new GH_InstanceDescription() { Name = "Disabled", NickName = "D", Description = "To enable this output, right-click the component and set Run in background to false." };
        public static readonly GH_InstanceDescription TeklaPoint = new GH_InstanceDescription() { Name = "TS Point", NickName = "P", Description = "Tekla Structures Point" };
        public static readonly GH_InstanceDescription TeklaPart = new GH_InstanceDescription() { Name = "Part", NickName = "Pa", Description = "Tekla Structures Part" };
        /// <summary>
        /// Beam and Beams share NickName B with Bolt below, so a component with two of these
        /// outputs would show two B outputs.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaBeam = new GH_InstanceDescription() { Name = "Beam", NickName = "B", Description = "Tekla Structures Beam" };
        public static readonly GH_InstanceDescription TeklaBeams = new GH_InstanceDescription() { Name = "Beams", NickName = "B", Description = "Tekla Structures Beams" };
        public static readonly GH_InstanceDescription TeklaPolyBeam = new GH_InstanceDescription() { Name = "PolyBeam", NickName = "P", Description = "Tekla Structures Polybeam" };
        public static readonly GH_InstanceDescription TeklaColumn = new GH_InstanceDescription() { Name = "Column", NickName = "C", Description = "Tekla Structures Column" };
        public static readonly GH_InstanceDescription TeklaPanel = new GH_InstanceDescription() { Name = "Panel", NickName = "P", Description = "Tekla Structures Panel" };
        public static readonly GH_InstanceDescription TeklaPlate = new GH_InstanceDescription() { Name = "Plate", NickName = "P", Description = "Tekla Structures Plate" };
        public static readonly GH_InstanceDescription TeklaSlab = new GH_InstanceDescription() { Name = "Slab", NickName = "S", Description = "Tekla Structures Slab" };
        public static readonly GH_InstanceDescription TeklaItem = new GH_InstanceDescription() { Name = "Item", NickName = "I", Description = "Tekla Structures Item" };
        public static readonly GH_InstanceDescription TeklaComponent = new GH_InstanceDescription() { Name = "Component", NickName = "C", Description = "Tekla Structures Component" };
        public static readonly GH_InstanceDescription TeklaGrid = new GH_InstanceDescription() { Name = "Grid", NickName = "G", Description = "Tekla Structures Grid" };
        /// <summary>
        /// Cut Part, Cut Plane and EdgeChamfer share NickName C; Fitting uses F.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaBooleanPart = new GH_InstanceDescription() { Name = "Cut Part", NickName = "C", Description = "Tekla Structures Boolean Part" };
        public static readonly GH_InstanceDescription TeklaCutPlane = new GH_InstanceDescription() { Name = "Cut Plane", NickName = "C", Description = "Tekla Structures Cut Plane" };
        /// <summary>
        /// EdgeChamfer is written without a space, unlike the other two-word Names here such as Cut
        /// Part and Cut Plane.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaEdgeChamfer = new GH_InstanceDescription() { Name = "EdgeChamfer", NickName = "C", Description = "Tekla Structures Edge Chamfer" };
        public static readonly GH_InstanceDescription TeklaFitting = new GH_InstanceDescription() { Name = "Fitting", NickName = "F", Description = "Tekla Structures Fitting" };
        public static readonly GH_InstanceDescription TeklaBolt = new GH_InstanceDescription() { Name = "Bolt", NickName = "B", Description = "Tekla Structures Bolt" };
        #endregion

        /// <summary>
        /// Subcategory labels for the component entries; the leading digit makes text ordering give
        /// Steel, Concrete, Edit, Attributes, Input, Test, where the plain words would sort
        /// Attributes first and Steel fifth.
        /// </summary>
        public static class TabHeadings
        {
            /// <summary>
            /// Static readonly rather than const, so each use reads the value from this class at
            /// run time instead of having it copied in at compile time.
            /// </summary>
            public static readonly string Steel = "1 Steel";
            public static readonly string Concrete = "2 Concrete";
            public static readonly string Edit = "3 Edit";
            public static readonly string Attributes = "4 Attributes";
            public static readonly string Input = "5 Input";
            /// <summary>
            /// The digit 6 sorts Test after Input, last of the six.
            /// </summary>
            public static readonly string Test = "6 Test";
        }
    }
}
