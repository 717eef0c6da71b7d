/*
 * Holds the shared text and ribbon placement for the plug-in's Grasshopper objects. Each static
 * field is a GH_InstanceDescription: Name is the full label, NickName the short canvas label,
 * Description the tooltip, and Category and SubCategory, where set, choose the tab and panel.
 * Component and parameter descriptors take their tab from VersionSpecificConstants.TabHeading and
 * their panel from the nested PanelHeadings strings. Input, output and option descriptors set only
 * the three text fields. Several descriptions are built during static initialization by passing an
 * enum type to EnumHelpers.EnumToString with a newline argument, so that part of their text comes
 * from those enums rather than from literals here.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using AllaTo.Properties;
using AllaTo.Extensions;
using AllaTo.Components;
using System.Drawing;

namespace AllaTo.Tools
{
    /// <summary>
    /// Every field is static readonly and is initialized in textual order the first time the class
    /// is touched. Readonly fixes only the reference. The object initializers show that
    /// GH_InstanceDescription has settable properties, so code that edits a shared instance changes
    /// the labels of every object built from that field. Names are not unique across fields
    /// (several share 点, 梁 or 名称), so code should pick a descriptor by field and never look one up
    /// by its Name text.
    /// </summary>
    public static class ParamInfos
    {
         // PANELS
        public static class PanelHeadings
        {
            /// <summary>
            /// Each heading string is the key that groups descriptors into a panel, so descriptors
            /// with exactly the same string share one panel. The leading spaces are part of that
            /// key. Counting down from Params (seven) to Modify (one), more leading spaces make a
            /// heading compare lower in ordinal string order, because a space sorts before any
            /// visible character.
            /// </summary>
            public static readonly string Params = "       参数";
            public static readonly string Steel = "      钢材";
            public static readonly string Concrete = "     混凝土";
            public static readonly string Edit = "    编辑";
            public static readonly string Attributes = "   属性";
            /// <summary>
            /// Deconstruct, Expand and Extract hold the identical string, so every descriptor that
            /// uses any of the three lands in one panel. Changing the text of only one of them
            /// would split that panel in two.
            /// </summary>
            public static readonly string Deconstruct = "  提取";
            public static readonly string Expand = "  提取";
            public static readonly string Extract = "  提取";
            public static readonly string Modify = " 修改";
            /// <summary>
            /// The three headings that start with 99 have no leading space and begin with a digit.
            /// In ordinal order they therefore compare after all of the space-prefixed headings
            /// above. TeklaLinkControl is the only descriptor here that uses Control.
            /// </summary>
            public static readonly string Control = "99 Control";
            public static readonly string Test = "99 Test";
            /// <summary>
            /// Only the six Get descriptors further down use this heading, which keeps the retired
            /// components apart from the current ones. CreateComponentComponentOLD is also marked
            /// deprecated in its text but stays under Edit.
            /// </summary>
            public static readonly string Deprecated = "99 Deprecated";
        }

        // COMPONENTS
        public static readonly GH_InstanceDescription TeklaLinkControl = new GH_InstanceDescription
        {
            Name = @"T菜单",
            NickName = @"Tekla Menu",
            Description = @"用于集中控制Tekla组件的命令",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Control
        };

        /// <summary>
        /// Params-panel descriptors describe parameters that reference objects already in Tekla, as
        /// opposed to the Steel and Concrete creators. Each one pairs a Chinese Name with a Latin
        /// NickName, and the NickName is what the canvas shows when nicknames are displayed.
        /// </summary>
        public static readonly GH_InstanceDescription ModelObjectParam = new GH_InstanceDescription
        {
            Name = @"T模型对象",
            NickName = @"MO",
            Description = @"将Tekla中的任何模型对象引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// The NickName Beam is also used by CreateSteelBeamComponent, CreateConcreteBeamComponent
        /// and ModifyBeamComponent, so the nickname alone does not tell these apart on the canvas.
        /// This descriptor references existing beams, columns, footings or panels rather than
        /// creating them.
        /// </summary>
        public static readonly GH_InstanceDescription BeamParam = new GH_InstanceDescription
        {
            Name = @"T梁",
            NickName = @"Beam",
            Description = @"将Tekla中的梁、柱、基础或板引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// Its text covers both plates and slabs, the same pair that TeklaPlateInput describes for
        /// component inputs and that PlateType lists as object types.
        /// </summary>
        public static readonly GH_InstanceDescription PlateParam = new GH_InstanceDescription
        {
            Name = @"T板",
            NickName = @"Plt",
            Description = @"将Tekla中的板或厚板引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// The Name marks the referenced object as a load (荷载). The NickName Item is shared with
        /// CreateItemComponent and CreateConcreteItemComponent.
        /// </summary>
        public static readonly GH_InstanceDescription ItemParam = new GH_InstanceDescription
        {
            Name = @"T荷载",
            NickName = @"Item",
            Description = @"将Tekla中的荷载引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// It has the same Name (T钢筋) as CreateSingleRebarComponent in the Concrete panel. Only the
        /// NickName (Rbr versus Bar) and the panel separate the reference param from the creator.
        /// </summary>
        public readonly static GH_InstanceDescription RebarParam = new GH_InstanceDescription
        {
            Name = @"T钢筋",
            NickName = @"Rbr",
            Description = @"将Tekla中的钢筋引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// Its Name, T零件, equals TeklaPart's Name. The NickName Cmpt and the field are what
        /// distinguish the two.
        /// </summary>
        public readonly static GH_InstanceDescription ComponentParam = new GH_InstanceDescription
        {
            Name = @"T零件",
            NickName = @"Cmpt",
            Description = @"将Tekla中的零件引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// TeklaPointParam passes this descriptor to its base constructor, so this Name, NickName
        /// and Params panel are what that parameter shows. ControlPointParam and
        /// CreatePointComponent use the same Name, 点.
        /// </summary>
        public readonly static GH_InstanceDescription PointParam = new GH_InstanceDescription
        {
            Name = @"T点",
            NickName = @"Pt",
            Description = @"将Tekla中的点引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// It sits in the Params panel next to ControlLineParam. The two differ by Name (直线 versus
        /// 辅助线) and by NickName (Ln versus CL).
        /// </summary>
        public readonly static GH_InstanceDescription LineParam = new GH_InstanceDescription
        {
            Name = @"T直线",
            NickName = @"Ln",
            Description = @"将Tekla中的直线引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// The construction-object param NickNames all start with C (CA, CC, CL, CP, CPt, CPC and
        /// C), which sets them apart from the plain geometry params Pt and Ln.
        /// </summary>
        public readonly static GH_InstanceDescription ControlArcParam = new GH_InstanceDescription
        {
            Name = @"T圆弧",
            NickName = @"CA",
            Description = @"将Tekla中的圆弧引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        public readonly static GH_InstanceDescription ControlCircleParam = new GH_InstanceDescription
        {
            Name = @"T圆",
            NickName = @"CC",
            Description = @"将Tekla中的圆引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        public readonly static GH_InstanceDescription ControlLineParam = new GH_InstanceDescription
        {
            Name = @"T辅助线",
            NickName = @"CL",
            Description = @"将Tekla中的辅助线引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// CP is taken by this plane descriptor, which is why the construction point descriptor
        /// below uses CPt instead.
        /// </summary>
        public readonly static GH_InstanceDescription ControlPlaneParam = new GH_InstanceDescription
        {
            Name = @"T平面",
            NickName = @"CP",
            Description = @"将Tekla中的平面引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// This is the third descriptor in the panel that shows 点 in its Name. Only the NickName
        /// CPt marks it as the construction-point variant.
        /// </summary>
        public readonly static GH_InstanceDescription ControlPointParam = new GH_InstanceDescription
        {
            Name = @"T点",
            NickName = @"CPt",
            Description = @"将Tekla中的点引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        public readonly static GH_InstanceDescription ControlPolycurveParam = new GH_InstanceDescription
        {
            Name = @"T多段线",
            NickName = @"CPC",
            Description = @"将Tekla中的多段线引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// This is the general construction-object param. Its one-letter NickName C is also used by
        /// ComponentCatalogComponent and by several input and output descriptors, such as Class,
        /// Curve and TeklaComponent.
        /// </summary>
        public readonly static GH_InstanceDescription ControlObjectParam = new GH_InstanceDescription
        {
            Name = @"T对象",
            NickName = @"C",
            Description = @"将Tekla中的对象引用到Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Params
        };
        /// <summary>
        /// The Steel-panel creators start here. Each description begins with 在Tekla中创建 (creates in
        /// Tekla), which marks them as components that add new model objects rather than reference
        /// existing ones.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSteelBeamComponent = new GH_InstanceDescription
        {
            Name = @"T钢梁",
            NickName = @"Beam",
            Description = @"在Tekla中创建钢梁",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// This is the two-point variant. It shares its NickName Beam2Pt with
        /// CreateConcreteBeam2PtComponent, so the steel and concrete versions differ only in the
        /// Name prefix (钢 versus 砼) and the panel.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSteelBeam2PtComponent = new GH_InstanceDescription
        {
            Name = @"T钢梁2点",
            NickName = @"Beam2Pt",
            Description = @"在Tekla中用2点创建钢梁",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// The NickName Column recurs in CreateConcreteColumnComponent. The Name prefix 钢 (steel)
        /// versus 砼 (concrete) and the panel keep the two apart.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSteelColumnComponent = new GH_InstanceDescription
        {
            Name = @"T钢柱",
            NickName = @"Column",
            Description = @"在Tekla中创建钢柱",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// CreatePlateComponent, CreateBentPlateComponent and CreateLoftedPlateComponent all use
        /// the NickName Plate, so on the canvas they are told apart by their full Names.
        /// </summary>
        public static readonly GH_InstanceDescription CreatePlateComponent = new GH_InstanceDescription
        {
            Name = @"T钢板",
            NickName = @"Plate",
            Description = @"在Tekla中创建钢板",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// BentPlateBoundaries and BentPlateRadius further down describe the boundary and radius
        /// inputs that a bent plate needs.
        /// </summary>
        public static readonly GH_InstanceDescription CreateBentPlateComponent = new GH_InstanceDescription
        {
            Name = @"T弯钢板",
            NickName = @"Plate",
            Description = @"在Tekla中创建弯钢板",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// Its description says the loft has no effect unless a position is set.
        /// CreateLoftedSlabComponent states the same precondition for slabs, and
        /// LoftedPlateBaseCurves and LoftedPlateFaceTypes describe the loft inputs.
        /// </summary>
        public static readonly GH_InstanceDescription CreateLoftedPlateComponent = new GH_InstanceDescription
        {
            Name = @"T放样钢板",
            NickName = @"Plate",
            Description = @"在Tekla中创建放样钢板，如果未设置位置，则放样无效",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// This is the steel counterpart of CreateConcreteItemComponent. Both keep the NickName
        /// Item, which ItemParam also uses.
        /// </summary>
        public static readonly GH_InstanceDescription CreateItemComponent = new GH_InstanceDescription
        {
            Name = @"T钢荷载",
            NickName = @"Item",
            Description = @"在Tekla中创建钢荷载",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// It creates a bolt group. TeklaBolt further down holds the text for a Tekla bolt object.
        /// </summary>
        public static readonly GH_InstanceDescription CreateBoltComponent = new GH_InstanceDescription
        {
            Name = @"T螺栓组",
            NickName = @"Bolt",
            Description = @"在Tekla中创建螺栓组",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };
        /// <summary>
        /// It creates an assembly. AssemblyObjects, AssemblyMainPart and AssemblySecondaries
        /// describe inputs of that kind, and their texts note that other assemblies may also be
        /// given as input.
        /// </summary>
        public static readonly GH_InstanceDescription CreateAssemblyComponent = new GH_InstanceDescription
        {
            Name = @"T装配体",
            NickName = @"Assembly",
            Description = @"在Tekla中创建装配体",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Steel
        };

        /// <summary>
        /// The Concrete-panel creators start here. The beam, two-point beam and column creators
        /// reuse the steel NickNames and differ by the 砼 Name prefix.
        /// </summary>
        public static readonly GH_InstanceDescription CreateConcreteBeamComponent = new GH_InstanceDescription
        {
            Name = @"T砼梁",
            NickName = @"Beam",
            Description = @"在Tekla中创建砼梁",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };

        /// <summary>
        /// It shares its NickName Beam2Pt with the steel two-point creator, so the Name and the
        /// panel are the only visible differences.
        /// </summary>
        public static readonly GH_InstanceDescription CreateConcreteBeam2PtComponent = new GH_InstanceDescription
        {
            Name = @"T砼梁2点",
            NickName = @"Beam2Pt",
            Description = @"在Tekla中用2点创建砼梁",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        public static readonly GH_InstanceDescription CreateConcreteColumnComponent = new GH_InstanceDescription
        {
            Name = @"T砼柱",
            NickName = @"Column",
            Description = @"在Tekla中创建砼柱",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// The panel (砼板) and slab (厚砼板) creators differ by the 厚 (thick) in the Name. They are the
        /// concrete counterparts of the plate and slab types that PlateType lists.
        /// </summary>
        public static readonly GH_InstanceDescription CreatePanelComponent = new GH_InstanceDescription
        {
            Name = @"T砼板",
            NickName = @"Panel",
            Description = @"在Tekla中创建砼板",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        public static readonly GH_InstanceDescription CreateSlabComponent = new GH_InstanceDescription
        {
            Name = @"T厚砼板",
            NickName = @"Slab",
            Description = @"在Tekla中创建厚砼板",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// Its description says a position must be set, the same precondition that
        /// CreateLoftedPlateComponent states for plates.
        /// </summary>
        public static readonly GH_InstanceDescription CreateLoftedSlabComponent = new GH_InstanceDescription
        {
            Name = @"T放样厚砼板",
            NickName = @"Slab",
            Description = @"在Tekla中创建放样厚砼板，位置需要设置",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// The pad and strip footing creators use the English nicknames Pad and Strip.
        /// TeklaPadFooting and TeklaStripFooting hold the matching object text.
        /// </summary>
        public static readonly GH_InstanceDescription CreatePadFootingComponent = new GH_InstanceDescription
        {
            Name = @"T基脚",
            NickName = @"Pad",
            Description = @"在Tekla中创建基脚",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        public static readonly GH_InstanceDescription CreateStripFootingComponent = new GH_InstanceDescription
        {
            Name = @"T条形基脚",
            NickName = @"Strip",
            Description = @"在Tekla中创建条形基脚",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// This is the concrete twin of CreateItemComponent, with the NickName Item and the 砼
        /// prefix.
        /// </summary>
        public static readonly GH_InstanceDescription CreateConcreteItemComponent = new GH_InstanceDescription
        {
            Name = @"T砼荷载",
            NickName = @"Item",
            Description = @"在Tekla中创建砼荷载",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };

        /// <summary>
        /// The rebar creators live in the Concrete panel rather than a panel of their own. The
        /// NickNames Bar and BarGroup separate single bars from groups.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSingleRebarComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋",
            NickName = @"Bar",
            Description = @"在Tekla中创建钢筋",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// It creates a rebar group. The group inputs described further down (spacing, spacing
        /// type, exclude type, stirrup type and offsets) carry the text for this kind of component.
        /// </summary>
        public static readonly GH_InstanceDescription CreateRebarGroupComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋组",
            NickName = @"BarGroup",
            Description = @"在Tekla中创建钢筋组",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };

        /// <summary>
        /// It is placed under Concrete although its description does not name a material: it
        /// inserts continuous beams between each of the input points. FittingType lists the values
        /// of BeamExtruderSolverInput.FittingTypeEnum.
        /// </summary>
        public static readonly GH_InstanceDescription ExtrudeBeamsComponent = new GH_InstanceDescription
        {
            Name = @"T连续梁",
            NickName = @"Extrude",
            Description = @"在Tekla中的每个输入点之间插入连续梁",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };
        /// <summary>
        /// Its description notes that it can also create a single steel part, so it is not
        /// concrete-only despite its panel.
        /// </summary>
        public static readonly GH_InstanceDescription CreateCastUnitComponent = new GH_InstanceDescription
        {
            Name = @"T铸造单元",
            NickName = @"CastUnit",
            Description = @"在Tekla中创建铸造单元。也可用于创建单个钢零件。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Concrete
        };

        /// <summary>
        /// The Edit-panel descriptors modify existing parts or add objects other than members. This
        /// one and CutPlaneComponent both use the NickName Cut.
        /// </summary>
        public static readonly GH_InstanceDescription BooleanPartComponent = new GH_InstanceDescription
        {
            Name = @"T零件切割",
            NickName = @"Cut",
            Description = @"用另一个零件切割一个零件",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// FlipPlane describes the option that flips the cutting plane to change which side is
        /// removed. CuttingFatherPart names the part being cut.
        /// </summary>
        public static readonly GH_InstanceDescription CutPlaneComponent = new GH_InstanceDescription
        {
            Name = @"T平面切割",
            NickName = @"Cut",
            Description = @"用另一个平面切割一个平面",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        public static readonly GH_InstanceDescription EdgeChamferComponent = new GH_InstanceDescription
        {
            Name = @"T边倒角",
            NickName = @"Chamfer",
            Description = @"为零件创建边倒角",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// It fits the end of a part to a plane. CuttingFatherPart's text covers the part input for
        /// both cutting and fitting.
        /// </summary>
        public static readonly GH_InstanceDescription FittingComponent = new GH_InstanceDescription
        {
            Name = @"T拟合平面",
            NickName = @"Fitting",
            Description = @"将零件的末端拟合到平面",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };

        /// <summary>
        /// The expanded, regular and deprecated component creators all use the NickName Component
        /// and the Edit panel, so their full Name is what tells them apart.
        /// </summary>
        public static readonly GH_InstanceDescription CreateComponentComponentExpanded = new GH_InstanceDescription
        {
            Name = @"T组件(扩展)",
            NickName = @"Component",
            Description = @"在Tekla中创建组件、连接或详图。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };

        /// <summary>
        /// Its description tells users to connect the Component Catalog into the Name input so that
        /// the component's required inputs appear. This makes ComponentCatalogComponent its usual
        /// upstream partner.
        /// </summary>
        public static readonly GH_InstanceDescription CreateComponentComponent = new GH_InstanceDescription
        {
            Name = @"T组件",
            NickName = @"Component",
            Description = @"在Tekla中创建组件、连接或详图。将“组件目录”中的组件连接到“名称”输入，以显示所需的组件输入。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };

        /// <summary>
        /// It keeps English text and stays under Edit rather than the Deprecated heading. Its Name
        /// and Description carry the deprecated marking.
        /// </summary>
        public static readonly GH_InstanceDescription CreateComponentComponentOLD = new GH_InstanceDescription
        {
            Name = @"Component (Deprecated)",
            NickName = @"Component",
            Description = @"Deprecated. Creates a component, connection or detail in Tekla Structures",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// GridLabelsX, GridLabelsY and GridLabelsZ describe its label inputs, which take
        /// space-separated labels for each axis.
        /// </summary>
        public static readonly GH_InstanceDescription CreateGridComponent = new GH_InstanceDescription
        {
            Name = @"T轴网",
            NickName = @"Grid",
            Description = @"在Tekla中创建轴网",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// Unlike its neighbours, its NickName is Chinese (T临时点, temporary point). The description
        /// says the points are removed when the component is deleted, the same rule that
        /// TeklaPointParam applies to its own points in RemovedFromDocument.
        /// </summary>
        public static readonly GH_InstanceDescription CreatePointComponent = new GH_InstanceDescription
        {
            Name = @"T点",
            NickName = @"T临时点",
            Description = @"为Tekla中的可视化创建临时点。删除此组件时，这些点也会删除。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// Its description says the output type follows the type of the input geometry, and that
        /// arcs and polycurves need a newer Tekla. ControlObjectLineTypeUnavailable carries the
        /// matching version note for line types.
        /// </summary>
        public static readonly GH_InstanceDescription CreateConstructionObjectComponent = new GH_InstanceDescription
        {
            Name = @"T构造对象",
            NickName = @"CObject",
            Description = @"在Tekla中创建构造对象，例如点、线、圆、圆弧、多曲线或平面（圆弧和多曲线需要Tekla2019或更新版本）。输出类型将取决于输入几何图形的类型。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        /// <summary>
        /// The surface treatment and surface object creators both use the NickName Surface. Only
        /// the Name (表面处理 versus 表面) separates them.
        /// </summary>
        public static readonly GH_InstanceDescription CreateSurfaceTreatmentComponent = new GH_InstanceDescription
        {
            Name = @"T表面处理",
            NickName = @"Surface",
            Description = @"在Tekla中创建表面处理",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };
        public static readonly GH_InstanceDescription CreateSurfaceObjectComponent = new GH_InstanceDescription
        {
            Name = @"T表面",
            NickName = @"Surface",
            Description = @"在Tekla中创建表面",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Edit
        };

        /// <summary>
        /// The catalog descriptors use one-letter NickNames (P, M, S, C and R) and a bare catalog
        /// name as their description. The letters P, M and S collide with many input descriptors,
        /// but those sit on different objects.
        /// </summary>
        public static readonly GH_InstanceDescription ProfileCatalogComponent = new GH_InstanceDescription
        {
            Name = @"T截面目录",
            NickName = @"P",
            Description = @"截面目录",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription MaterialCatalogComponent = new GH_InstanceDescription
        {
            Name = @"T材料目录",
            NickName = @"M",
            Description = @"材料目录",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription ShapeCatalogComponent = new GH_InstanceDescription
        {
            Name = @"T形状目录",
            NickName = @"S",
            Description = @"形状目录",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription ComponentCatalogComponent = new GH_InstanceDescription
        {
            Name = @"T组件目录",
            NickName = @"C",
            Description = @"组件目录",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// Its description says it selects the bar size, grade and bend radius. These are the same
        /// three parts that ReinforcingBar takes as a semicolon-separated string.
        /// </summary>
        public static readonly GH_InstanceDescription ReinfocementCatalogComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋目录",
            NickName = @"R",
            Description = @"钢筋目录 - 选择钢筋尺寸、等级和弯曲半径",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// Each attribute builder sits in the Attributes panel. Its Expand counterpart uses the
        /// Expand heading, which shares its string with Deconstruct and Extract.
        /// </summary>
        public static readonly GH_InstanceDescription PartAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T零件属性",
            NickName = @"Attributes",
            Description = @"零件属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// Because the Expand heading equals Deconstruct's string, this descriptor lands in the
        /// same panel as the Get and Deconstruct descriptors.
        /// </summary>
        public static readonly GH_InstanceDescription ExpandPartAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T展开零件属性",
            NickName = @"ExpAttributes",
            Description = @"展开零件属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Expand
        };
        /// <summary>
        /// This, SetUDAComponent and ModifyBeamComponent are the only three descriptors filed under
        /// Modify, the panel for changing objects that already exist.
        /// </summary>
        public static readonly GH_InstanceDescription SetComponentAttributeComponent = new GH_InstanceDescription
        {
            Name = @"T属性设置",
            NickName = @"ASet",
            Description = @"设置现有Tekla组件的属性（连接、细节、接缝、自定义零件、插件）",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Modify
        };
        /// <summary>
        /// According to its description, its output is meant for the UDA input of an attributes
        /// component, for SetUDAComponent, or for the Attributes input of the Component component.
        /// The string it builds therefore has to follow the syntax that UDAInput and
        /// ComponentAttributes describe.
        /// </summary>
        public static readonly GH_InstanceDescription ConstructUDAComponent = new GH_InstanceDescription
        {
            Name = @"T构造UDA",
            NickName = @"UDA",
            Description = @"构造表示一个或多个用户定义属性或组件属性的字符串。输出可用于“属性”组件的UDA输入、“设置UDAs”组件或“组件”组件的“属性”输入。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription SetUDAComponent = new GH_InstanceDescription
        {
            Name = @"设置UDAs",
            NickName = @"USet",
            Description = @"为任何模型对象设置用户定义的属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Modify
        };
        /// <summary>
        /// GetUDAValueComponent and GetAllUDAsComponent share the NickName UGet. The Name tells
        /// whether one value or all user-defined attributes are read.
        /// </summary>
        public static readonly GH_InstanceDescription GetUDAValueComponent = new GH_InstanceDescription
        {
            Name = @"T查询UDA值",
            NickName = @"UGet",
            Description = @"从任何模型对象获取用户定义属性的值",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        public static readonly GH_InstanceDescription GetAllUDAsComponent = new GH_InstanceDescription
        {
            Name = @"T查询所有UDAs",
            NickName = @"UGet",
            Description = @"从任何模型对象获取所有用户定义的属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// ReportPropertyName, ReportPropertyType and ReportPropertyValue hold the text for the
        /// name, type and value of a report property.
        /// </summary>
        public static readonly GH_InstanceDescription GetReportPropertyComponent = new GH_InstanceDescription
        {
            Name = @"T查询属性",
            NickName = @"Prop",
            Description = @"从任何模型对象获取报表属性的值",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// It parses a UDA string into name, value and type. UDAOutput's text points users to this
        /// component to split up its output.
        /// </summary>
        public static readonly GH_InstanceDescription ExpandUDAsComponent = new GH_InstanceDescription
        {
            Name = @"展开UDAs",
            NickName = @"ExpUDA",
            Description = @"将由用户定义的属性组成的字符串解析为属性名称、值和类型",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Expand
        };
        /// <summary>
        /// AssemblyLevel describes how far up the hierarchy such a lookup goes: a negative level
        /// counts from the topmost assembly down.
        /// </summary>
        public static readonly GH_InstanceDescription GetAssemblyComponent = new GH_InstanceDescription
        {
            Name = @"T查询装配体",
            NickName = @"AGet",
            Description = @"获取模型对象所属的装配体",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// The Position input descriptor further down documents an equivalent text syntax, so a
        /// plain string can be used in place of this component's output.
        /// </summary>
        public static readonly GH_InstanceDescription PositionComponent = new GH_InstanceDescription
        {
            Name = @"T位置",
            NickName = @"Pos",
            Description = @"位置",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription ExpandPositionComponent = new GH_InstanceDescription
        {
            Name = @"T展开位置",
            NickName = @"ExpPos",
            Description = @"展开位置",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Expand
        };
        /// <summary>
        /// Its description chains it into PositionComponent: the output angle goes into the
        /// rotation input. BeamAxis, OrientationUpVector and BeamRotationAngle carry the matching
        /// port text.
        /// </summary>
        public static readonly GH_InstanceDescription BeamRotationComponent = new GH_InstanceDescription
        {
            Name = @"T梁旋转",
            NickName = @"Rot",
            Description = @"根据梁轴和所需的上方向向量计算所需的梁（或柱等）旋转角度。将该组件的输出角度插入位置组件的旋转输入。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// The numbering and deforming attribute builders each have an Expand twin that uses the
        /// same words prefixed with 展开 (expand). NickNames add an Exp prefix, for example Numbering
        /// and ExpNumbering.
        /// </summary>
        public static readonly GH_InstanceDescription NumberingAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T编号属性",
            NickName = @"Numbering",
            Description = @"编号属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription ExpandNumberingAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T展开编号属性",
            NickName = @"ExpNumbering",
            Description = @"展开编号属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Expand
        };
        public static readonly GH_InstanceDescription DeformingAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T变形属性",
            NickName = @"Deforming",
            Description = @"变形属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription ExpandDeformingAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T展开变形属性",
            NickName = @"ExpDeforming",
            Description = @"展开变形属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Expand
        };
        /// <summary>
        /// RebarAttributesComponent reuses the NickName Attributes from PartAttributesComponent.
        /// The Name 钢筋属性 separates the rebar version.
        /// </summary>
        public static readonly GH_InstanceDescription RebarAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋属性",
            NickName = @"Attributes",
            Description = @"钢筋属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription RebarGroupAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋组属性",
            NickName = @"Group",
            Description = @"钢筋组属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// Its description says to use HooksAttributesComponent to set separate start and end
        /// hooks. The Start and End hook descriptors further down carry those per-end fields.
        /// </summary>
        public static readonly GH_InstanceDescription HookAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋弯钩属性",
            NickName = @"Hook",
            Description = @"钢筋弯钩属性。使用“钩子属性”组件设置单独的开始钩子属性和结束钩子属性。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        public static readonly GH_InstanceDescription HooksAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T钩子属性",
            NickName = @"Hooks",
            Description = @"钢筋构造属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// CoverAttributes further down holds the port text that goes with this component's cover
        /// thickness attributes.
        /// </summary>
        public static readonly GH_InstanceDescription CoverAttributesComponent = new GH_InstanceDescription
        {
            Name = @"T钢筋保护层属性",
            NickName = @"Cover",
            Description = @"钢筋保护层厚度属性",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// It uses a regular string rather than a verbatim one, so each \n becomes a real line
        /// break in the tooltip. The numbered steps explain how to find a plugin's input order by
        /// inserting the plugin by hand and reading it back with the deconstruct component.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentInputComponent = new GH_InstanceDescription
        {
            Name = @"T插件输入",
            NickName = @"Input",
            Description = "从Tekla对象、点和多边形创建Tekla插件的输入。应连接到“组件”组件。可变输入参数，缩放以添加更多输入。\n\n要查找所需的输入序列，\n1。将名为“分解组件”的组件插入定义\n2。手动将插件插入Tekla型号\n3。将手动插入的插件引用到“解构组件”的输入中\n4。检查名为“输入类型”和“输入”的输出\n\n",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// Its description warns that properties are only computed when the matching output is
        /// connected downstream, so a tooltip shows no value until the component is rerun.
        /// ConnectOutputToShowValue carries the same notice for an output left unconnected.
        /// </summary>
        public static readonly GH_InstanceDescription DeconstructBeamComponent = new GH_InstanceDescription
        {
            Name = @"T分解梁",
            NickName = @"DeBeam",
            Description = "将梁、柱、基脚或板解构为其输入几何图形和属性。\n\n注意：仅当相应的输出连接到下游时，才会计算属性（因此无法从工具提示预览值）。连接输出并重新运行组件（双击）以显示输出值。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// It repeats DeconstructBeamComponent's note about lazily computed outputs word for word.
        /// The three deconstruct descriptors with this note need to be edited together to keep them
        /// consistent.
        /// </summary>
        public static readonly GH_InstanceDescription DeconstructPlateComponent = new GH_InstanceDescription
        {
            Name = @"T分解板",
            NickName = @"DePlate",
            Description = "将板或楼板解构为其输入几何图形和属性。\n\n注意：仅当相应的输出连接到下游时，才会计算属性（因此无法从工具提示预览值）。连接输出并重新运行组件（双击）以显示输出值。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// This is the third copy of the lazily computed output note, here for loads.
        /// </summary>
        public static readonly GH_InstanceDescription DeconstructItemComponent = new GH_InstanceDescription
        {
            Name = @"T分解荷载",
            NickName = @"DeItem",
            Description = "将荷载解构为其输入几何图形和属性。\n\n注意：仅当相应的输出连接到下游时，才会计算属性（因此无法从工具提示预览值）。连接输出并重新运行组件（双击）以显示输出值。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        public static readonly GH_InstanceDescription DeconstructComponentComponent = new GH_InstanceDescription
        {
            Name = @"T分解组件",
            NickName = @"DeComponent",
            Description = @"将组件解构为其输入几何图形和属性。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// It splits an assembly or cast unit into its contents. AssemblyMainPartOutput,
        /// AssemblySecondariesOutput and AssemblyAllPartsOutput describe the parts it returns.
        /// </summary>
        public static readonly GH_InstanceDescription DeconstructAssemblyComponent = new GH_InstanceDescription
        {
            Name = @"T分解装配体",
            NickName = @"DeAssembly",
            Description = @"将Tekla组件或铸造单元分解为其包含的对象。",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deconstruct
        };
        /// <summary>
        /// The deprecated Get descriptors keep English text, all use the NickName Deprecated, and
        /// name the replacement param or deconstruct component in their description.
        /// </summary>
        public static readonly GH_InstanceDescription GetModelObjectComponent = new GH_InstanceDescription
        {
            Name = @"Get Model Object (Deprecated)",
            NickName = @"Deprecated",
            Description = @"Deprecated - use the Model Object param component",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };

        public static readonly GH_InstanceDescription GetBeamComponent = new GH_InstanceDescription
        {
            Name = @"Get Beam (Deprecated)",
            NickName = @"Deprecated",
            Description = @"Deprecated - use the Beam param or Deconstruct Beam component",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };
        public static readonly GH_InstanceDescription GetPlateComponent = new GH_InstanceDescription
        {
            Name = @"Get Plate or Slab (Deprecated)",
            NickName = @"Deprecated",
            Description = @"Deprecated - use the Plate param or Deconstruct Plate component",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };
        public static readonly GH_InstanceDescription GetItemComponent = new GH_InstanceDescription
        {
            Name = @"Get Item (Deprecated)",
            NickName = @"Deprecated",
            Description = @"Deprecated - use the Item param or Deconstruct Item component",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };
        public static readonly GH_InstanceDescription GetComponentComponent = new GH_InstanceDescription
        {
            Name = @"Get Component (Deprecated)",
            NickName = @"Deprecated",
            Description = @"Deprecated - use the Component param or Deconstruct Component component",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };
        /// <summary>
        /// It sits under the Deprecated heading but, unlike its neighbours, has Chinese text and
        /// the NickName Point instead of Deprecated.
        /// </summary>
        public static readonly GH_InstanceDescription GetPointComponent = new GH_InstanceDescription
        {
            Name = @"获取 Tekla 点",
            NickName = @"Point",
            Description = @"将 Tekla Structures 中的点参考到 Grasshopper",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Deprecated
        };
        /// <summary>
        /// The Extract heading equals Deconstruct's string, so the Brep and mesh conversions share
        /// that panel. The Meshing option descriptors further down describe meshing quality for the
        /// opposite direction, from Brep into Tekla.
        /// </summary>
        public static readonly GH_InstanceDescription ConvertToBrepComponent = new GH_InstanceDescription
        {
            Name = @"T转换到多重曲面",
            NickName = @"Brep",
            Description = @"将Tekla模型对象转换为Grasshopper中的多重曲面",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Extract
        };
        public static readonly GH_InstanceDescription ConvertToMeshComponent = new GH_InstanceDescription
        {
            Name = @"T转换到网格",
            NickName = @"Mesh",
            Description = @"将Tekla模型对象转换为Grasshopper中的网格",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Extract
        };
        /// <summary>
        /// ProjectionPlane describes its target input. If a curve is given, the plane normal to the
        /// curve at its start point is used as the projection plane.
        /// </summary>
        public static readonly GH_InstanceDescription ProfileContourComponent = new GH_InstanceDescription
        {
            Name = @"T截面线",
            NickName = @"Contour",
            Description = @"提取Tekla轮廓的截面和孔，并将其投影到平面或曲线的起点",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Extract
        };
        /// <summary>
        /// Per its description, it replaces any existing profile file of the same name, so the name
        /// acts as the key in the profile catalog. ProfileName describes that name input.
        /// </summary>
        public static readonly GH_InstanceDescription CreateProfileComponent = new GH_InstanceDescription
        {
            Name = @"T创建截面",
            NickName = @"Profile",
            Description = @"创建Tekla截面文件并将其添加到截面文件目录中，用相同的名称替换任何现有截面文件",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// It follows the same replace-by-name rule as CreateProfileComponent. ReplaceSimilarShapes
        /// adds a second rule that matches existing shapes by geometry.
        /// </summary>
        public static readonly GH_InstanceDescription CreateShapeComponent = new GH_InstanceDescription
        {
            Name = @"T创建形状",
            NickName = @"Shape",
            Description = @"创建Tekla形状轮廓并将其添加到形状目录中，用相同的名称替换任何现有形状",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Attributes
        };
        /// <summary>
        /// It modifies beam-type objects (beams, columns, panels and footings), the same set that
        /// BeamParam references and TeklaBeamInput describes.
        /// </summary>
        public static readonly GH_InstanceDescription ModifyBeamComponent = new GH_InstanceDescription
        {
            Name = @"T修改梁",
            NickName = @"Beam",
            Description = @"修改Tekla中的梁类型对象（梁、柱、面板、基脚）",
            Category = VersionSpecificConstants.TabHeading,
            SubCategory = PanelHeadings.Modify
        };
        /// <summary>
        /// From here on the descriptors set no Category or SubCategory. They place nothing on the
        /// ribbon and supply only a label, a short label and a tooltip.
        /// </summary>
        public static readonly GH_InstanceDescription EnableAllTeklaComponents = new GH_InstanceDescription
        {
            Name = @"启用Tekla组件",
            NickName = @"Enable",
            Description = @"启用属于Tekla连接的所有组件"
        };
        /// <summary>
        /// This, DisableAllTeklaObjectCreatingComponents and DisableTeklaComponentsWhenOpening all
        /// use the NickName Disable. The Name and Description give the scope: all linked
        /// components, only object-creating ones, or disabling when a file is opened.
        /// </summary>
        public static readonly GH_InstanceDescription DisableAllTeklaComponents = new GH_InstanceDescription
        {
            Name = @"禁用Tekla组件",
            NickName = @"Disable",
            Description = @"禁用属于Tekla连接的所有组件"
        };
        public static readonly GH_InstanceDescription DisableAllTeklaObjectCreatingComponents = new GH_InstanceDescription
        {
            Name = @"禁用对象创建组件",
            NickName = @"Disable",
            Description = @"禁用在Tekla中创建对象的所有组件"
        };

        /// <summary>
        /// Its description is just the Name text repeated. RecomputeComponent further down covers
        /// recomputing a single component.
        /// </summary>
        public static readonly GH_InstanceDescription RecomputeTeklaComponents = new GH_InstanceDescription
        {
            Name = @"重算Tekla组件",
            NickName = @"Recompute",
            Description = @"重新计算Tekla组件"
        };
        public static readonly GH_InstanceDescription SelectAllTeklaObjects = new GH_InstanceDescription
        {
            Name = @"选择Tekla中的所有对象",
            NickName = @"Select",
            Description = @"选择当前在Tekla中生成的所有对象"
        };

        /// <summary>
        /// The description says it deletes all objects in Tekla. SelectAllTeklaObjects, by
        /// contrast, limits itself to objects currently generated.
        /// </summary>
        public static readonly GH_InstanceDescription DeleteAllTeklaObjects = new GH_InstanceDescription
        {
            Name = @"删除Tekla中的所有对象",
            NickName = @"Delete",
            Description = @"删除Tekla中的所有对象"
        };
        public static readonly GH_InstanceDescription BakeAllToTekla = new GH_InstanceDescription
        {
            Name = @"烘焙Tekla中的所有模型对象",
            NickName = @"Bake",
            Description = @"烘焙Tekla中的所有模型对象"
        };

        public static readonly GH_InstanceDescription DisableTeklaComponentsWhenOpening = new GH_InstanceDescription
        {
            Name = @"启动时禁用Tekla组件",
            NickName = @"Disable",
            Description = @"启动时禁用Tekla组件"
        };

        /// <summary>
        /// It removes shape profiles that were created from Grasshopper and are not used by
        /// anything in the Tekla model. The description gives model performance as the benefit.
        /// </summary>
        public static readonly GH_InstanceDescription DeleteUnusedShapes = new GH_InstanceDescription
        {
            Name = @"删除未使用的形状",
            NickName = @"Delete Shapes",
            Description = @"从形状目录中删除Grasshopper创建的、Tekla模型中的任何项目均未使用的所有形状轮廓。这可以加快模型的性能。"
        };
        /// <summary>
        /// It edits the default attribute values applied to Tekla objects that are created from
        /// Grasshopper.
        /// </summary>
        public static readonly GH_InstanceDescription DefaultAttributeValues = new GH_InstanceDescription
        {
            Name = @"默认属性",
            NickName = @"Attributes",
            Description = @"编辑应用于从Grasshopper创建的Tekla对象的默认属性值。"
        };
        public static readonly GH_InstanceDescription ViewHelp = new GH_InstanceDescription
        {
            Name = @"查看帮助 由QQ群:1234567 汉化",
            NickName = @"Help",
            Description = @"打开Tekla用户辅助帮助页面中的链接"
        };
        /// <summary>
        /// Its Name and NickName are exactly the same as RegenerateObjects. Only the description
        /// separates refreshing a component's inputs and outputs from regenerating objects in
        /// Tekla.
        /// </summary>
        public static readonly GH_InstanceDescription RecomputeComponent = new GH_InstanceDescription
        {
            Name = @"重新计算",
            NickName = @"重计算",
            Description = @"更新组件输入和输出"
        };
        /// <summary>
        /// It refreshes references so they pick up changes made to the referenced objects in the
        /// Tekla model.
        /// </summary>
        public static readonly GH_InstanceDescription UpdateParameter = new GH_InstanceDescription
        {
            Name = @"刷新Tekla对象引用",
            NickName = @"刷新",
            Description = @"获取引用对象的最新状态，以防在Tekla模型中进行了修改"
        };
        /// <summary>
        /// It shares both labels with RecomputeComponent. Per its text, this one also regenerates
        /// any objects missing from the model.
        /// </summary>
        public static readonly GH_InstanceDescription RegenerateObjects = new GH_InstanceDescription
        {
            Name = @"重新计算",
            NickName = @"重计算",
            Description = @"更新Tekla结构中的对象，重新生成任何缺失的对象"
        };
        /// <summary>
        /// AsyncOutput's text refers to this option: an output is disabled while this is on, and
        /// setting it to False enables that output.
        /// </summary>
        public static readonly GH_InstanceDescription RunInBackground = new GH_InstanceDescription
        {
            Name = @"在后台运行",
            NickName = @"后台",
            Description = @"在后台更新Tekla模型，以提高蚱蜢的响应能力。"
        };
        /// <summary>
        /// Baking makes independent copies, so the baked objects are not tied to the component that
        /// generated them, unlike the objects that DeleteTeklaObjects removes.
        /// </summary>
        public static readonly GH_InstanceDescription BakeToTekla = new GH_InstanceDescription
        {
            Name = @"烘焙到Tekla",
            NickName = @"Bake",
            Description = @"在Tekla中创建该组件生成的模型对象的独立副本。"
        };
        public static readonly GH_InstanceDescription DeleteTeklaObjects = new GH_InstanceDescription
        {
            Name = @"删除Tekla中的对象",
            NickName = @"删除",
            Description = @"删除Tekla中该组件生成的模型对象。"
        };
        /// <summary>
        /// Per its description, when the geometry or main input is empty all generated objects are
        /// deleted. The next valid input then creates objects with new GUIDs, so anything keyed on
        /// the old GUIDs loses track of them.
        /// </summary>
        public static readonly GH_InstanceDescription DeleteIfInputIsEmpty = new GH_InstanceDescription
        {
            Name = @"输入为空时删除",
            NickName = @"删除空值",
            Description = @"当几何体或主输入为空时，删除所有生成的对象。下次输入包含有效数据时，对象将获得新的GUID。"
        };
        /// <summary>
        /// This option trades identity for speed: the component's objects are deleted when inputs
        /// change, and the created objects get a new GUID on every solve.
        /// </summary>
        public static readonly GH_InstanceDescription DeleteOnInputModifications = new GH_InstanceDescription
        {
            Name = @"在修改输入时删除",
            NickName = @"重生成",
            Description = @"在修改输入时删除Tekla中该组件创建的对象，以便更快地更新输入部件。创建的对象将在每次解算时获得新的guid。"
        };
        /// <summary>
        /// It shows every edge of an object's mesh in Tekla, including internal ones.
        /// </summary>
        public static readonly GH_InstanceDescription ShowInternalLines = new GH_InstanceDescription
        {
            Name = @"用Tekla显示内部线条",
            NickName = @"线条",
            Description = @"在Tekla结构中显示对象网格的所有（包括内部）边缘。"
        };
        /// <summary>
        /// The six meshing options run from Minimal through Jagged, Coarse, Smooth and Ultra to
        /// Document. Coarse is the one labelled as the default, and the Minimal and Ultra texts
        /// note their effect on SubD input.
        /// </summary>
        public static readonly GH_InstanceDescription MeshingMinimal = new GH_InstanceDescription
        {
            Name = @"最小（不精确但最快）",
            NickName = @"最小",
            Description = @"将多重曲面传输到Tekla时，使用最小（最不精确）网格。这使得subD:s格外粗糙。"
        };
        public static readonly GH_InstanceDescription MeshingJagged = new GH_InstanceDescription
        {
            Name = @"锯齿状（不精确但更快）",
            NickName = @"锯齿",
            Description = @"将多重曲面传输到Tekla时，使用锯齿状（不精确）网格。"
        };
        public static readonly GH_InstanceDescription MeshingCoarse = new GH_InstanceDescription
        {
            Name = @"粗糙（默认）",
            NickName = @"粗糙",
            Description = @"将多重曲面传输到Tekla时使用粗糙的网格。"
        };
        public static readonly GH_InstanceDescription MeshingSmooth = new GH_InstanceDescription
        {
            Name = @"平滑（较慢）",
            NickName = @"平滑",
            Description = @"将多重曲面传输到Tekla时，使用平滑网格。"
        };
        public static readonly GH_InstanceDescription MeshingUltra = new GH_InstanceDescription
        {
            Name = @"超平滑（最慢）",
            NickName = @"超平滑",
            Description = @"将多重曲面传输到Tekla时，使用超平滑网格。这使得subD:s格外平滑，通常不需要。"
        };
        /// <summary>
        /// Instead of a fixed level, it uses the current Rhino document's mesh settings when Breps
        /// are sent to Tekla.
        /// </summary>
        public static readonly GH_InstanceDescription MeshingDocument = new GH_InstanceDescription
        {
            Name = @"当前Rhino文档设置",
            NickName = @"文档",
            Description = @"将多重曲面传输到Tekla时，使用当前Rhino文档设置进行网格划分。"
        };
        /// <summary>
        /// With this on, every created UDA goes onto the same model object. Otherwise each one goes
        /// onto a separate model object.
        /// </summary>
        public static readonly GH_InstanceDescription CombineUDAs = new GH_InstanceDescription
        {
            Name = @"合并UDAs",
            NickName = @"合并",
            Description = @"合并创建的UDA，以便将每个UDA添加到同一个模型对象中。否则，它们将被添加到单独的模型对象中。"
        };
        /// <summary>
        /// This is the notice text for an output that was not computed. It goes with the lazily
        /// computed outputs described by the deconstruct components.
        /// </summary>
        public static readonly GH_InstanceDescription ConnectOutputToShowValue = new GH_InstanceDescription
        {
            Name = @"输出未计算",
            NickName = @"无值",
            Description = @"注意：将输出连接到面板，然后重新运行组件（双击）以显示输出值。"
        };
        /// <summary>
        /// It gives the maximum number of control points that Tekla will create when the part is
        /// inserted.
        /// </summary>
        public static readonly GH_InstanceDescription MaxControlPoints = new GH_InstanceDescription
        {
            Name = @"最大控制点",
            NickName = @"MaxPts",
            Description = @"插入此零件时，tekla将创建的最大控制点数量。"
        };
        /// <summary>
        /// A higher value gives a smoother SubD mesh, per its description.
        /// </summary>
        public static readonly GH_InstanceDescription SubDDisplayDensity = new GH_InstanceDescription
        {
            Name = @"SubD 显示密度",
            NickName = @"密度",
            Description = @"SubD 显示密度-数字越大，网格越平滑。"
        };
        /// <summary>
        /// Point and Points carry identical Name, NickName and Description, so users see no
        /// difference between them. Only the field used in code differs.
        /// </summary>
        public readonly static GH_InstanceDescription Point = new GH_InstanceDescription
        {
            Name = @"点",
            NickName = @"P",
            Description = @"点",
        };
        public readonly static GH_InstanceDescription Points = new GH_InstanceDescription
        {
            Name = @"点",
            NickName = @"P",
            Description = @"点",

        };
        /// <summary>
        /// The NickNames A and B pair the start and end points. StartPointOffsetX and the
        /// descriptors after it use Dx and Dx2 to keep the same start and end split.
        /// </summary>
        public readonly static GH_InstanceDescription StartPoint = new GH_InstanceDescription
        {
            Name = @"起点",
            NickName = @"A",
            Description = @"起点",
        };

        public readonly static GH_InstanceDescription EndPoint = new GH_InstanceDescription
        {
            Name = @"终点",
            NickName = @"B",
            Description = @"终点",
        };

        /// <summary>
        /// A point only sets the load's insertion point. A line also sets its rotation axis.
        /// </summary>
        public static readonly GH_InstanceDescription ItemPointOrLine = new GH_InstanceDescription
        {
            Name = @"直线",
            NickName = @"L",
            Description = @"用于设置荷载插入点的点或线。直线也可以设置荷载的旋转轴。",
        };

        public readonly static GH_InstanceDescription Line = new GH_InstanceDescription
        {
            Name = @"直线",
            NickName = @"L",
            Description = @"直线",
        };

        /// <summary>
        /// The point or line given here sets both the origin and the direction of the surface
        /// treatment.
        /// </summary>
        public readonly static GH_InstanceDescription SurfaceDirection = new GH_InstanceDescription
        {
            Name = @"方向",
            NickName = @"D",
            Description = @"用于设置表面处理原点和方向的点或线。",
        };

        public readonly static GH_InstanceDescription Curve = new GH_InstanceDescription
        {
            Name = @"曲线",
            NickName = @"C",
            Description = @"曲线",
        };
        public readonly static GH_InstanceDescription Boundary = new GH_InstanceDescription
        {
            Name = @"边界",
            NickName = @"B",
            Description = @"边界",
        };

        /// <summary>
        /// These are the plate boundaries to be joined into a bent plate. BentPlateRadius supplies
        /// the bend radius.
        /// </summary>
        public readonly static GH_InstanceDescription BentPlateBoundaries = new GH_InstanceDescription
        {
            Name = @"边界",
            NickName = @"B",
            Description = @"连接到弯曲板的板边界",
        };
        /// <summary>
        /// The base curves of a lofted plate or slab, usually two. CreateLoftedPlateComponent's
        /// note about setting a position also applies.
        /// </summary>
        public readonly static GH_InstanceDescription LoftedPlateBaseCurves = new GH_InstanceDescription
        {
            Name = @"曲线",
            NickName = @"C",
            Description = @"放样板或楼板的基础曲线（通常为两条）",
        };
        /// <summary>
        /// It is a regular string, so \n makes real line breaks. The two face-type codes, 0 and 1,
        /// are written out literally rather than produced by EnumHelpers.EnumToString, so this text
        /// does not follow any change to the underlying values.
        /// </summary>
        public static readonly GH_InstanceDescription LoftedPlateFaceTypes = new GH_InstanceDescription
        {
            Name = @"板面类型",
            NickName = @"F",
            Description = "放样板或楼板的面类型：\n垂直度=0\n边界为曲线平面=1\n\n您可以单击鼠标右键进行设置。",
        };
        public readonly static GH_InstanceDescription Plane = new GH_InstanceDescription
        {
            Name = @"平面",
            NickName = @"P",
            Description = @"平面",
        };

        /// <summary>
        /// It takes a plane or a curve. For a curve, the plane perpendicular to the curve at its
        /// start point is used, the rule ProfileContourComponent's description also states.
        /// </summary>
        public static readonly GH_InstanceDescription ProjectionPlane = new GH_InstanceDescription
        {
            Name = @"平面",
            NickName = @"P",
            Description = @"要将轮廓投影到的平面或曲线。对于曲线，将使用曲线起点处的垂直平面。",
        };
        /// <summary>
        /// A point sets only the profile origin. A plane sets the origin and also orients the
        /// profile by its axes, and a curve uses its start point. With no input, the centre of the
        /// profile's bounding box is the origin.
        /// </summary>
        public static readonly GH_InstanceDescription ProfileGeometryPlane = new GH_InstanceDescription
        {
            Name = @"原点",
            NickName = @"O",
            Description = @"如果输入是一个点，它将被用作轮廓原点。如果输入是平面，则平面原点将用作轮廓原点，平面轴将用于确定轮廓的方向。如果输入是曲线，则曲线起点是轮廓原点。默认情况下，轮廓边界框的中心点是原点。",
        };
        /// <summary>
        /// When load geometry is supplied it overrides any shape profile input.
        /// </summary>
        public static readonly GH_InstanceDescription ItemGeometry = new GH_InstanceDescription
        {
            Name = @"几何体",
            NickName = @"G",
            Description = @"荷载几何体。此输入将替代任何形状轮廓输入。",
        };
        /// <summary>
        /// A rectangle is the way to get a construction plane of a given size, per the description.
        /// </summary>
        public static readonly GH_InstanceDescription ControlObjectGeometry = new GH_InstanceDescription
        {
            Name = @"几何体",
            NickName = @"G",
            Description = "在Tekla中将几何体转化为建筑对象。\n要创建特定大小的构造平面，请使用矩形作为输入。",
        };
        /// <summary>
        /// SolidMesh and SolidBrep describe the same part solid in two forms, mesh and Brep, with
        /// the NickNames M and B.
        /// </summary>
        public readonly static GH_InstanceDescription SolidMesh = new GH_InstanceDescription
        {
            Name = @"网格",
            NickName = @"M",
            Description = @"零件实体作为网格",
        };
        public readonly static GH_InstanceDescription SolidBrep = new GH_InstanceDescription
        {
            Name = @"多重曲面",
            NickName = @"B",
            Description = @"零件实体作为多重曲面",
        };

        /// <summary>
        /// ProfileOutline and ProfileHoles split a profile into its outer outline and its holes,
        /// the two results described by ProfileContourComponent.
        /// </summary>
        public readonly static GH_InstanceDescription ProfileOutline = new GH_InstanceDescription
        {
            Name = @"轮廓线",
            NickName = @"O",
            Description = @"外形轮廓",
        };
        public readonly static GH_InstanceDescription ProfileHoles = new GH_InstanceDescription
        {
            Name = @"孔",
            NickName = @"H",
            Description = @"轮廓孔",
        };

        /// <summary>
        /// The list of point types comes from EnumHelpers.EnumToString over
        /// CreatePointBaseComponent.PointType, called with a newline argument. It is computed once
        /// during static initialization, so an exception there would surface as a
        /// TypeInitializationException the first time ParamInfos is used.
        /// </summary>
        public readonly static GH_InstanceDescription PointType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",

            Description = "点类型:\n" + EnumHelpers.EnumToString<CreatePointBaseComponent.PointType>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        /// <summary>
        /// It carries the part attributes object. PartAttributesComponent describes the component
        /// that builds it.
        /// </summary>
        public static readonly GH_InstanceDescription PartAttributes = new GH_InstanceDescription
        {
            Name = @"属性",
            NickName = @"A",
            Description = @"零件属性",
        };

        /// <summary>
        /// The text describes the string form of a position: plane, rotation and depth, each given
        /// as an enum name or a number with an optional offset in brackets. The parts are separated
        /// by commas or semicolons or placed on separate lines. PositionPlane, PositionRotation and
        /// PositionDepth list the enum names.
        /// </summary>
        public static readonly GH_InstanceDescription Position = new GH_InstanceDescription
        {
            Name = @"位置",
            NickName = @"P",
            Description = "零件位置。使用“位置”组件为此输入创建位置对象。\n\n" +
                        "还可以使用具有以下语法的字符串作为输入：\n" +
                        "平面_枚举（平面_偏移）、旋转_枚举（旋转_偏移）、深度_枚举（深度_偏移）\n" +
                        "偏移是可选的。可以使用数字代替枚举字符串。\n\n" +
                        "语法示例：\n" +
                        "右（1200），顶（45.0），后\n" +
                        "或等效：\n " +
                        "1（1200）；1 (45.0); 2\n" +
                        "或偶数：\n " +
                        "1 1200\n " +
                        "Top 45.0\n " +
                        "2\n" +
                        ""
        };

        /// <summary>
        /// NumberingAttributes and DeformingAttributes are the inputs that take the outputs of the
        /// numbering and deforming attribute builders.
        /// </summary>
        public static readonly GH_InstanceDescription NumberingAttributes = new GH_InstanceDescription
        {
            Name = @"编号",
            NickName = @"N",
            Description = @"零件编号属性"
        };

        public static readonly GH_InstanceDescription DeformingAttributes = new GH_InstanceDescription
        {
            Name = @"变形",
            NickName = @"D",
            Description = @"零件变形属性"
        };

        /// <summary>
        /// The \\ in source produces one backslash in the text. The description says attribute
        /// prefixes up to a dot are removed unless that dot is escaped with a backslash. Each UDA
        /// goes on its own line or after a semicolon, as a name followed by a value.
        /// </summary>
        public static readonly GH_InstanceDescription UDAInput = new GH_InstanceDescription
        {
            Name = @"UDA",
            NickName = @"U",
            Description = "用户定义的属性。将零件的每个UDA添加到自己的行中（作为多行数据，而不是列表），或用分号分隔。\n\n" +
                        "属性前缀将被删除，例如“beam_属性”。“注释”变成了“注释”。如果不需要，请在点前面加一个反斜杠（\\）。\n\n" +
                        "语法示例：\nMyStringUDA “我的用户文本”\n" +
                        "MyIntegerUDA 3\n" +
                        "MyFloatUDA 12.5\n\n您还可以使用“构造UDA”组件创建属性输入。\n\n" +
                        ""
        };
        /// <summary>
        /// UDAOutput and UDAsOutput are identical in every field, and both point users to
        /// ExpandUDAsComponent to split the string.
        /// </summary>
        public static readonly GH_InstanceDescription UDAOutput = new GH_InstanceDescription
        {
            Name = @"UDA",
            NickName = @"U",
            Description = @"用户定义的属性。使用展开UDA组件来分隔UDA。"
        };
        public static readonly GH_InstanceDescription UDAsOutput = new GH_InstanceDescription
        {
            Name = @"UDA",
            NickName = @"U",
            Description = @"用户定义的属性。使用展开UDA组件来分隔UDA。"
        };

        public static readonly GH_InstanceDescription UDAName = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"用户定义属性的名称"
        };
        /// <summary>
        /// The type list is built from AttributesReader.AttributeTypeEnum. ReportPropertyType uses
        /// the same enum, so both tooltips change together when that enum changes.
        /// </summary>
        public static readonly GH_InstanceDescription UDAType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = "用户定义属性的类型:\n" + EnumHelpers.EnumToString<AttributesReader.AttributeTypeEnum>("\n") + "\n您可以右键单击以设置.",
        };
        /// <summary>
        /// The output version lists string, integer and decimal as literal text rather than
        /// building the list from the enum.
        /// </summary>
        public static readonly GH_InstanceDescription UDATypeOutput = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = @"用户定义属性的类型（字符串、整数或小数）",
        };
        public static readonly GH_InstanceDescription UDAValue = new GH_InstanceDescription
        {
            Name = @"值",
            NickName = @"V",
            Description = @"用户定义属性的值"
        };
        public static readonly GH_InstanceDescription ReportPropertyName = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"报表属性的名称"
        };
        /// <summary>
        /// It shares its enum and its right-click hint with UDAType. Only the wording before the
        /// list differs.
        /// </summary>
        public static readonly GH_InstanceDescription ReportPropertyType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = "报表属性的类型:\n" + EnumHelpers.EnumToString<AttributesReader.AttributeTypeEnum>("\n") + "\n您可以右键设置.",
        };
        public static readonly GH_InstanceDescription ReportPropertyValue = new GH_InstanceDescription
        {
            Name = @"值",
            NickName = @"V",
            Description = @"报表属性的值"
        };

        /// <summary>
        /// Counting goes up the assembly hierarchy. A negative value counts instead from the
        /// topmost assembly.
        /// </summary>
        public static readonly GH_InstanceDescription AssemblyLevel = new GH_InstanceDescription
        {
            Name = @"级别",
            NickName = @"L",
            Description = @"装配级别，以便在层次结构中向上。使用负值从最顶端的部件开始计数。"
        };

        /// <summary>
        /// The fitting types come from BeamExtruderSolverInput.FittingTypeEnum, which is read when
        /// ParamInfos is initialized.
        /// </summary>
        public static readonly GH_InstanceDescription FittingType = new GH_InstanceDescription
        {
            Name = @"拟合类型",
            NickName = @"F",
            Description = "拟合类型:\n" + EnumHelpers.EnumToString<BeamExtruderSolverInput.FittingTypeEnum>("\n") + "\n你可右键设置.",
        };
        /// <summary>
        /// BeamType lists beam, column, panel, pad footing and strip footing. PlateType lists only
        /// plate and slab.
        /// </summary>
        public static readonly GH_InstanceDescription BeamType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = @"对象类型（梁、柱、板、垫木基脚、条形基脚）"
        };
        public static readonly GH_InstanceDescription PlateType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = @"对象类型（板、楼板）"
        };
        public static readonly GH_InstanceDescription BentPlateRadius = new GH_InstanceDescription
        {
            Name = @"半径",
            NickName = @"R",
            Description = @"弯曲板半径"
        };

        public readonly static GH_InstanceDescription BeamAxis = new GH_InstanceDescription
        {
            Name = @"轴",
            NickName = @"A",
            Description = @"梁或柱的轴线"
        };
        /// <summary>
        /// If a plane is connected instead of a vector, the plane normal is used as the up
        /// direction.
        /// </summary>
        public readonly static GH_InstanceDescription OrientationUpVector = new GH_InstanceDescription
        {
            Name = @"向上",
            NickName = @"U",
            Description = @"梁所需的上方向向量。如果连接平面，将使用平面法线。"
        };
        /// <summary>
        /// The rotation output is meant to go into the rotation input of PositionComponent,
        /// completing the chain that BeamRotationComponent describes.
        /// </summary>
        public readonly static GH_InstanceDescription BeamRotationAngle = new GH_InstanceDescription
        {
            Name = @"旋转",
            NickName = @"R",
            Description = @"与提供的上方向向量对齐所需的梁（或柱等）旋转。该输出可插入位置组件的旋转输入。"
        };

        /// <summary>
        /// The three assembly numbering fields use two-letter NickNames starting with A. The Short
        /// variants after them drop that prefix and use P and S.
        /// </summary>
        public static readonly GH_InstanceDescription AssemblyNumber = new GH_InstanceDescription
        {
            Name = @"装配体编号",
            NickName = @"AN",
            Description = @"装配体编号",
        };
        public static readonly GH_InstanceDescription AssemblyNumberPrefix = new GH_InstanceDescription
        {
            Name = @"装配体前缀",
            NickName = @"AP",
            Description = @"装配体编号前缀",
        };
        public static readonly GH_InstanceDescription AssemblyNumberStartNumber = new GH_InstanceDescription
        {
            Name = @"装配体起始编号",
            NickName = @"AS",
            Description = @"装配体起始编号",
        };
        /// <summary>
        /// It has the same meaning as AssemblyNumberPrefix with a shorter Name and NickName.
        /// RebarPrefix and RebarStartNumber use the same short labels P and S.
        /// </summary>
        public static readonly GH_InstanceDescription AssemblyNumberPrefixShort = new GH_InstanceDescription
        {
            Name = @"前缀",
            NickName = @"P",
            Description = @"装配体编号前缀",
        };
        public static readonly GH_InstanceDescription AssemblyNumberStartNumberShort = new GH_InstanceDescription
        {
            Name = @"起始编号",
            NickName = @"S",
            Description = @"装配体编号起始数字",
        };

        /// <summary>
        /// The cast unit types come from Tekla.Structures.Model.Part.CastUnitTypeEnum.
        /// AssemblyType's description says an assembly's type depends on the part material and this
        /// cast unit type.
        /// </summary>
        public static readonly GH_InstanceDescription CastUnitType = new GH_InstanceDescription
        {
            Name = @"铸造单元类型",
            NickName = @"CU",
            Description = "铸造单元类型:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.Part.CastUnitTypeEnum>("\n") +
            "\n你可右键设置.",
        };

        public static readonly GH_InstanceDescription Class = new GH_InstanceDescription
        {
            Name = @"类别",
            NickName = @"C",
            Description = @"类别",
        };
        /// <summary>
        /// DeformingData is the whole object. The four fields after it split it into start angle,
        /// end angle, cambering and shortening.
        /// </summary>
        public static readonly GH_InstanceDescription DeformingData = new GH_InstanceDescription
        {
            Name = @"变形数据",
            NickName = @"D",
            Description = @"变形数据",
        };
        public static readonly GH_InstanceDescription DeformingDataAngle = new GH_InstanceDescription
        {
            Name = @"起始角度",
            NickName = @"A",
            Description = @"变形数据角度",
        };
        /// <summary>
        /// The NickName A2 is also used by EndHookAngle. The two sit on different kinds of
        /// components.
        /// </summary>
        public static readonly GH_InstanceDescription DeformingDataAngle2 = new GH_InstanceDescription
        {
            Name = @"结束角度",
            NickName = @"A2",
            Description = @"变形数据结束角度",
        };
        public static readonly GH_InstanceDescription DeformingDataCambering = new GH_InstanceDescription
        {
            Name = @"弧度",
            NickName = @"C",
            Description = @"变形数据弧度",
        };
        public static readonly GH_InstanceDescription DeformingDataShortening = new GH_InstanceDescription
        {
            Name = @"缩短",
            NickName = @"S",
            Description = @"变形数据缩短",
        };
        public static readonly GH_InstanceDescription Finish = new GH_InstanceDescription
        {
            Name = @"完成",
            NickName = @"F",
            Description = @"完成",
        };
        public static readonly GH_InstanceDescription Material = new GH_InstanceDescription
        {
            Name = @"材料",
            NickName = @"M",
            Description = @"材料",
        };
        public static readonly GH_InstanceDescription Name = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"名称",
        };
        /// <summary>
        /// The part numbering fields mirror the assembly trio with the NickNames PN, PP and PS.
        /// </summary>
        public static readonly GH_InstanceDescription PartNumber = new GH_InstanceDescription
        {
            Name = @"零件编号",
            NickName = @"PN",
            Description = @"零件编号",
        };
        public static readonly GH_InstanceDescription PartNumberPrefix = new GH_InstanceDescription
        {
            Name = @"零件前缀",
            NickName = @"PP",
            Description = @"零件编号前缀",
        };
        public static readonly GH_InstanceDescription PartNumberStartNumber = new GH_InstanceDescription
        {
            Name = @"零件起始数字",
            NickName = @"PS",
            Description = @"零件编号起始数字",
        };

        /// <summary>
        /// Phase and PourPhase both use the NickName Ph. The Name (阶段 versus 浇注阶段) separates
        /// ordinary phase from pour phase.
        /// </summary>
        public static readonly GH_InstanceDescription Phase = new GH_InstanceDescription
        {
            Name = @"阶段",
            NickName = @"Ph",
            Description = @"阶段",
        };

        /// <summary>
        /// DepthOffsetInput and PositionDepth share the Name 深度 and the NickName D, although one is
        /// a numeric offset and the other lists Position.DepthEnum. PlaneOffsetInput and
        /// RotationOffsetInput repeat this pattern for plane and rotation.
        /// </summary>
        public static readonly GH_InstanceDescription DepthOffsetInput = new GH_InstanceDescription
        {
            Name = @"深度",
            NickName = @"D",
            Description = @"位置深度偏移量"
        };
        /// <summary>
        /// Unlike most enum-based descriptions, the plane, rotation and depth lists end right after
        /// the enum text, with no right-click hint.
        /// </summary>
        public static readonly GH_InstanceDescription PositionDepth = new GH_InstanceDescription
        {
            Name = @"深度",
            NickName = @"D",
            Description = "位置深度:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.Position.DepthEnum>("\n"),
        };
        /// <summary>
        /// PositionDepthOffset, PositionPlaneOffset and PositionRotationOffset have two-letter
        /// NickNames (DO, PO and RO). These keep them distinct from the one-letter enum inputs D, P
        /// and R.
        /// </summary>
        public static readonly GH_InstanceDescription PositionDepthOffset = new GH_InstanceDescription
        {
            Name = @"深度偏移量",
            NickName = @"DO",
            Description = @"位置深度偏移量",
        };
        public static readonly GH_InstanceDescription PlaneOffsetInput = new GH_InstanceDescription
        {
            Name = @"平面",
            NickName = @"P",
            Description = @"位置平面偏移量"
        };
        public static readonly GH_InstanceDescription PositionPlane = new GH_InstanceDescription
        {
            Name = @"平面",
            NickName = @"P",
            Description = "位置平面:\n" + EnumHelpers.EnumToString<Tekla.Structures.Model.Position.PlaneEnum>("\n"),
        };
        public static readonly GH_InstanceDescription PositionPlaneOffset = new GH_InstanceDescription
        {
            Name = @"平面偏移量",
            NickName = @"PO",
            Description = @"位置平面偏移量",
        };

        public static readonly GH_InstanceDescription RotationOffsetInput = new GH_InstanceDescription
        {
            Name = @"旋转",
            NickName = @"R",
            Description = @"位置旋转偏移量"
        };
        public static readonly GH_InstanceDescription PositionRotation = new GH_InstanceDescription
        {
            Name = @"旋转",
            NickName = @"R",
            Description = "位置旋转:\n" + EnumHelpers.EnumToString<Tekla.Structures.Model.Position.RotationEnum>("\n"),
        };
        public static readonly GH_InstanceDescription PositionRotationOffset = new GH_InstanceDescription
        {
            Name = @"旋转偏移量",
            NickName = @"RO",
            Description = @"位置旋转偏移量",
        };

        public static readonly GH_InstanceDescription PourPhase = new GH_InstanceDescription
        {
            Name = @"浇注阶段",
            NickName = @"Ph",
            Description = @"浇注阶段",
        };
        /// <summary>
        /// Profile holds the profile file as a string, and Shape holds a shape profile as a string.
        /// Each has a Name descriptor beside it for the item being created.
        /// </summary>
        public static readonly GH_InstanceDescription Profile = new GH_InstanceDescription
        {
            Name = @"截面",
            NickName = @"Pr",
            Description = @"Tekla截面文件作为字符串"
        };
        public static readonly GH_InstanceDescription ProfileName = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"要创建的截面文件的名称"
        };
        public static readonly GH_InstanceDescription Shape = new GH_InstanceDescription
        {
            Name = @"形状",
            NickName = @"S",
            Description = @"Tekla形状(截面)作为字符串"
        };
        public static readonly GH_InstanceDescription ShapeName = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"要创建的形状的名称"
        };
        /// <summary>
        /// A shape matches when it has the same geometry and reference position. Objects that use
        /// the old shape are switched to the new name. If this is false and the geometry already
        /// exists under another name, the new shape cannot be created.
        /// </summary>
        public static readonly GH_InstanceDescription ReplaceSimilarShapes = new GH_InstanceDescription
        {
            Name = @"替换具有相同几何图形的现有形状",
            NickName = @"R",
            Description = "替换具有相同几何图形（和参考位置）的任何现有形状。使用旧形状的对象将被修改为使用此组件创建的具有新名称的对象。\n\n如果此选项设置为false，并且形状几何体已经存在，并且具有另一个形状名称，则无法创建新形状。"
        };

        /// <summary>
        /// Each of the six offset fields is one component of the start or end offset. Start uses
        /// Dx, Dy and Dz, and end adds a 2 to each.
        /// </summary>
        public static readonly GH_InstanceDescription StartPointOffsetX = new GH_InstanceDescription
        {
            Name = @"起点偏移量X",
            NickName = @"Dx",
            Description = @"起点偏移量X"
        };
        public static readonly GH_InstanceDescription StartPointOffsetY = new GH_InstanceDescription
        {
            Name = @"起点偏移量Y",
            NickName = @"Dy",
            Description = @"起点偏移量X"
        };
        public static readonly GH_InstanceDescription StartPointOffsetZ = new GH_InstanceDescription
        {
            Name = @"起点偏移量Z",
            NickName = @"Dz",
            Description = @"起点偏移量Z"
        };
        public static readonly GH_InstanceDescription EndPointOffsetX = new GH_InstanceDescription
        {
            Name = @"终点偏移量X",
            NickName = @"Dx2",
            Description = @"终点偏移量X"
        };
        public static readonly GH_InstanceDescription EndPointOffsetY = new GH_InstanceDescription
        {
            Name = @"终点偏移量Y",
            NickName = @"Dy2",
            Description = @"终点偏移量Y"
        };
        public static readonly GH_InstanceDescription EndPointOffsetZ = new GH_InstanceDescription
        {
            Name = @"终点偏移量Z",
            NickName = @"Dz2",
            Description = @"终点偏移量Z"
        };

        /// <summary>
        /// It takes the Tekla component's name and/or number, optionally with a type, separated by
        /// semicolons.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentItem = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"Tekla组件名称和/或编号（可选类型），用分号分隔。示例：LayoutPointPlugin-100000"
        };
        /// <summary>
        /// The field is spelled ComponentDescritpion, and callers have to use that spelling.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentDescritpion = new GH_InstanceDescription
        {
            Name = @"描述",
            NickName = @"D",
            Description = @"Tekla组件描述"
        };
        public static readonly GH_InstanceDescription ComponentChildren = new GH_InstanceDescription
        {
            Name = @"创建对象",
            NickName = @"O",
            Description = @"由Tekla组件创建的对象"
        };
        /// <summary>
        /// ComponentInputTypes and ComponentInputObjects are the two outputs that the plugin-input
        /// instructions tell users to inspect on a component that was inserted by hand.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentInputTypes = new GH_InstanceDescription
        {
            Name = @"输入类型",
            NickName = @"IT",
            Description = @"插入的Tekla组件的输入类型。在试图通过Grasshopper插入Tekla组件时，可用于确定所需的输入。"
        };
        public static readonly GH_InstanceDescription ComponentInputObjects = new GH_InstanceDescription
        {
            Name = @"输入",
            NickName = @"I",
            Description = @"插入的Tekla组件的输入（即拾取的点和对象）。在试图通过Grasshopper插入Tekla组件时，可用于确定所需的输入。"
        };
        public static readonly GH_InstanceDescription ComponentName = new GH_InstanceDescription
        {
            Name = @"组件名称",
            NickName = @"N",
            Description = @"组件名称",
        };
        public static readonly GH_InstanceDescription ComponentNumber = new GH_InstanceDescription
        {
            Name = @"组件编号",
            NickName = @"No",
            Description = @"组件编号",
        };
        public static readonly GH_InstanceDescription AttributeFile = new GH_InstanceDescription
        {
            Name = @"属性文件",
            NickName = @"AF",
            Description = @"插入的Tekla组件的输入（即拾取的点和对象）。在试图通过Grasshopper插入Tekla组件时，可用于确定所需的输入。"
        };
        /// <summary>
        /// Attributes go one per line or separated by semicolons, as a name followed by a value. As
        /// with UDAInput, prefixes before a dot are removed unless the dot is escaped with a
        /// backslash. The numbered steps show how to find attribute names through the deconstruct
        /// component.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentAttributes = new GH_InstanceDescription
        {
            Name = @"属性",
            NickName = @"A",
            Description = "组件属性。将组件的每个属性添加到自己的行中（作为多行数据，而不是列表），或用分号分隔它们。\n\n" +
                          "属性前缀将被删除，例如“宏属性”。“LongSideOption”变成了“LongSideOption”。如果不需要，请在点前面加一个反斜杠（\\）。\n\n" +
                          "语法示例：\n" +
                          "MainPargrade “Undefined”\n" +
                          "Sidebars 4\n" +
                          "TirrupCover-240.0\n\n" +
                          "您还可以使用“Construct UDA”组件创建属性输入\n\n" +
                          "以查找属性名称，\n" +
                          "1。将名为“解构组件”的Grasshopper组件插入定义\n" +
                          "2。手动将Tekla组件/连接插入Tekla型号\n" +
                          "3。将手动插入的组件/连接引用到“解构组件”的输入中\n" +
                          "4。检查名为“属性”的输出\n\n" +
                          "",
        };

        /// <summary>
        /// Attributes that still have their default value are not listed. To see such an attribute,
        /// it has to be changed in Tekla's dialog before the deconstruct component is rerun.
        /// </summary>
        public static readonly GH_InstanceDescription ComponentAttributesOutput = new GH_InstanceDescription
        {
            Name = @"属性",
            NickName = @"A",
            Description = "组件属性。\n\n" +
            "如果某些可用属性具有默认值，则它们不会显示。要显示具有默认值的属性的名称，请使用Tekla中组件的对话框手动为该属性设置另一个值，然后重新触发该解构组件。\n\n" +
            "您还可以通过在Tekla中保存组件的预设，然后用文本编辑器打开预设文件来获取所有可用属性的名称。\n\n" +
            "",
        };
        public readonly static GH_InstanceDescription MainPart = new GH_InstanceDescription
        {
            Name = @"主要零件",
            NickName = @"M",
            Description = @"主要零件"
        };
        /// <summary>
        /// If the single-secondary input holds anything, the multiple-secondaries input is ignored.
        /// Both descriptions state this precedence, so a change to it has to be made in both.
        /// </summary>
        public readonly static GH_InstanceDescription SecondaryPart = new GH_InstanceDescription
        {
            Name = @"1 辅助",
            NickName = @"1S",
            Description = "单个辅助零件-如果每个插入的Tekla组件只需要一个辅助零件，则使用此输入。\n\n" +
                        "这将覆盖“n个辅助”部件输入"

        };
        /// <summary>
        /// Each component's secondary parts go in their own list, so one branch corresponds to one
        /// inserted component.
        /// </summary>
        public static readonly GH_InstanceDescription SecondaryParts = new GH_InstanceDescription
        {
            Name = @"N 辅助",
            NickName = @"NS",
            Description = "多个辅助零件-如果每个插入的Tekla组件需要多个辅助输入零件，则使用此输入。在各自的列表中提供每个组件的零件。\n\n" +
            "如果“1辅助”零件输入包含任何内容，则将忽略此输入。",
        };
        public readonly static GH_InstanceDescription SecondaryPartOrParts = new GH_InstanceDescription
        {
            Name = @"辅助零件",
            NickName = @"S",
            Description = @"辅助零件"
        };
        /// <summary>
        /// InputPoint is for one point per component, Input2Points for a pair and InputNPoints for
        /// a list. InputPoint and InputNPoints share the NickName P, while the pair uses 2P.
        /// </summary>
        public static readonly GH_InstanceDescription InputPoint = new GH_InstanceDescription
        {
            Name = @"点",
            NickName = @"P",
            Description = @"单个输入点，例如细节位置。如果每个插入的Tekla组件只需要一个输入点，则使用此输入。"

        };
        public readonly static GH_InstanceDescription Input2Points = new GH_InstanceDescription
        {
            Name = @"2 点",
            NickName = @"2P",
            Description = @"两个输入点-如果每个插入的Tekla组件需要两个输入点（例如自定义零件），则使用该输入。在他们自己的列表中提供每对分数。",
        };
        public readonly static GH_InstanceDescription InputNPoints = new GH_InstanceDescription
        {
            Name = @"N 点",
            NickName = @"P",
            Description = @"多个输入点-如果每个插入的Tekla组件需要多个输入点，则使用此输入。在他们自己的列表中提供每组分数。",
        };
        public readonly static GH_InstanceDescription PointOrPoints = new GH_InstanceDescription
        {
            Name = @"点",
            NickName = @"P",
            Description = @"输入点",

        };
        /// <summary>
        /// A single point is also accepted, in which case the input axis is vertical.
        /// </summary>
        public readonly static GH_InstanceDescription InputPointOrLine = new GH_InstanceDescription
        {
            Name = @"直线",
            NickName = @"L",
            Description = @"自定义零件的输入行。也可以使用单点，在这种情况下，输入轴将是垂直的。"
        };

        public readonly static GH_InstanceDescription ComponentInput = new GH_InstanceDescription
        {
            Name = @"组件输入",
            NickName = @"CI",
            Description = @"自定义组件输入，例如具有非标准输入的插件。使用组件输入组件从Tekla对象和点创建输入。",

        };
        /// <summary>
        /// It uses the same numbered-steps text as ComponentInputComponent, in a regular string so
        /// that each \n makes a line break.
        /// </summary>
        public static readonly GH_InstanceDescription CustomComponentInput = new GH_InstanceDescription
        {
            Name = @"插件输入",
            NickName = @"PI",
            Description = "Tekla组件输入，例如具有非标准输入的插件。使用“插件输入”组件从Tekla对象和点创建输入。\n\n" +
            "要查找所需的输入序列，\n" +
            "1。将名为“解构组件”的组件插入定义\n" +
            "2。手动将插件插入Tekla型号\n" +
            "3。将手动插入的插件引用到“解构组件”的输入中\n" +
            "4。检查名为“输入类型”和“输入”的输出\n\n",

        };
        /// <summary>
        /// Lines, polylines and curves given here are converted into point lists automatically.
        /// </summary>
        public readonly static GH_InstanceDescription ComponentInputInput = new GH_InstanceDescription
        {
            Name = @"输入",
            NickName = @"I",
            Description = @"Tekla对象或用于插件输入的点/线/多段线/曲线。直线、多段线和曲线将自动转换为点列表。",

        };

        public readonly static GH_InstanceDescription AssemblyObjects = new GH_InstanceDescription
        {
            Name = @"对象",
            NickName = @"O",
            Description = @"Tekla将被转化为装配或铸造单元的对象。输入也可以是其他装配体。",
        };
        /// <summary>
        /// If this is empty, the first part of the object input becomes the main part. The
        /// description warns that adding a part directly as the main part can invalidate the
        /// assembly, for example when that part has connections.
        /// </summary>
        public readonly static GH_InstanceDescription AssemblyMainPart = new GH_InstanceDescription
        {
            Name = @"主要零件",
            NickName = @"M",
            Description = "组件或铸造单元的可选主要部件。此零件将直接添加，而不是作为子部件添加。\n\n" +
            "注意：直接添加一个零件作为主要零件可能会使组件无效，例如，如果该零件有连接。\n\n" +
            "如果此输入为空，则主要部分将是对象输入的第一部分。",
        };
        public readonly static GH_InstanceDescription AssemblySecondaries = new GH_InstanceDescription
        {
            Name = @"辅助",
            NickName = @"S",
            Description = @"组件的次要零件或组件。输入也可以是其他程序集。",
        };
        public readonly static GH_InstanceDescription AssemblyName = new GH_InstanceDescription
        {
            Name = @"名称",
            NickName = @"N",
            Description = @"装配体名称",
        };
        public readonly static GH_InstanceDescription AssemblyType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = @"装配体类型. 这取决于零件的材料和铸造单元类型。",
        };
        public readonly static GH_InstanceDescription AssemblyGuid = new GH_InstanceDescription
        {
            Name = @"Guid",
            NickName = @"G",
            Description = @"装配体GUID.",
        };
        public readonly static GH_InstanceDescription AssemblyMainPartOutput = new GH_InstanceDescription
        {
            Name = @"主要零件",
            NickName = @"M",
            Description = @"组件或铸造单元的主要部分。",
        };
        public readonly static GH_InstanceDescription AssemblySecondariesOutput = new GH_InstanceDescription
        {
            Name = @"辅助",
            NickName = @"S",
            Description = @"部件或铸造单元的次对象。",
        };
        public readonly static GH_InstanceDescription AssemblyAllPartsOutput = new GH_InstanceDescription
        {
            Name = @"所有零件",
            NickName = @"P",
            Description = @"属于该组件或铸造单元的所有零件。",
        };
        /// <summary>
        /// The labels are separated by spaces, so a label that contains a space would be split into
        /// two.
        /// </summary>
        public static readonly GH_InstanceDescription GridLabelsX = new GH_InstanceDescription
        {
            Name = @"标签X",
            NickName = @"X",
            Description = @"X轴的标签，用空格分隔。",
        };
        public static readonly GH_InstanceDescription GridLabelsY = new GH_InstanceDescription
        {
            Name = @"标签Y",
            NickName = @"Y",
            Description = @"Y轴的标签，用空格分隔。",
        };
        public static readonly GH_InstanceDescription GridLabelsZ = new GH_InstanceDescription
        {
            Name = @"标签Z",
            NickName = @"Z",
            Description = @"Z轴的标签，用空格分隔。",
        };

        public static readonly GH_InstanceDescription RebarFatherPart = new GH_InstanceDescription
        {
            Name = @"零件",
            NickName = @"P",
            Description = @"需要加强的部分"
        };

        public readonly static GH_InstanceDescription SingleBarShapePolygon = new GH_InstanceDescription
        {
            Name = @"形状",
            NickName = @"S",
            Description = @"钢筋形状多边形",

        };
        /// <summary>
        /// To make a tapered group, the grafting is removed and a list of polygons is given for the
        /// group's handle points.
        /// </summary>
        public readonly static GH_InstanceDescription RebarGroupShapePolygon = new GH_InstanceDescription
        {
            Name = @"形状",
            NickName = @"S",
            Description = @"钢筋形状的多边形。要创建锥形组，请从输入中删除嫁接，并为组控制柄点提供多边形列表。",
        };

        public readonly static GH_InstanceDescription RebarRange = new GH_InstanceDescription
        {
            Name = @"范围",
            NickName = @"R",
            Description = @"范围作为一条线加强",

        };

        public static readonly GH_InstanceDescription RebarAttributes = new GH_InstanceDescription
        {
            Name = @"属性",
            NickName = @"A",
            Description = @"钢筋属性",
        };
        public static readonly GH_InstanceDescription RebarGroupAttributes = new GH_InstanceDescription
        {
            Name = @"钢筋组",
            NickName = @"G",
            Description = @"钢筋组属性",
        };
        public static readonly GH_InstanceDescription HookAttributes = new GH_InstanceDescription
        {
            Name = @"钩子",
            NickName = @"H",
            Description = @"钢筋钩子属性",
        };

        public readonly static GH_InstanceDescription CoverAttributes = new GH_InstanceDescription
        {
            Name = @"保护层",
            NickName = @"C",
            Description = @"钢筋保护层厚度属性",
        };

        /// <summary>
        /// It takes size, grade and radius joined by semicolons, the same three values that
        /// ReinfocementCatalogComponent selects.
        /// </summary>
        public readonly static GH_InstanceDescription ReinforcingBar = new GH_InstanceDescription
        {
            Name = @"尺寸",
            NickName = @"S",
            Description = @"钢筋尺寸、等级和半径，用分号分隔。例：12；H30",

        };
        public static readonly GH_InstanceDescription RebarSize = new GH_InstanceDescription
        {
            Name = @"尺寸",
            NickName = @"S",
            Description = @"钢筋尺寸",
        };
        public static readonly GH_InstanceDescription RebarGrade = new GH_InstanceDescription
        {
            Name = @"等级",
            NickName = @"G",
            Description = @"钢筋等级",
        };
        public static readonly GH_InstanceDescription RebarRadius = new GH_InstanceDescription
        {
            Name = @"半径",
            NickName = @"R",
            Description = @"钢筋半径值",
        };
        public static readonly GH_InstanceDescription RebarPrefix = new GH_InstanceDescription
        {
            Name = @"前缀",
            NickName = @"P",
            Description = @"钢筋编号前缀"
        };
        public static readonly GH_InstanceDescription RebarStartNumber = new GH_InstanceDescription
        {
            Name = @"起始编号",
            NickName = @"S",
            Description = @"钢筋编号起始数字"
        };
        public static readonly GH_InstanceDescription InputPointDeformingState = new GH_InstanceDescription
        {
            Name = @"输入变形",
            NickName = @"D",
            Description = @"输入点变形状态",
        };
        /// <summary>
        /// The number of bars is used by one particular spacing type, named in its description.
        /// </summary>
        public static readonly GH_InstanceDescription NumberOfBars = new GH_InstanceDescription
        {
            Name = @"条形数量",
            NickName = @"N",
            Description = @"钢筋数量（用于间距类型提取编号）",
        };
        /// <summary>
        /// For the exact spacing type a list of spacing values is given instead of one value.
        /// </summary>
        public static readonly GH_InstanceDescription RebarSpacings = new GH_InstanceDescription
        {
            Name = @"间距",
            NickName = @"S",
            Description = @"钢筋间距。对于间距类型“精确间距”，请提供间距值列表。",
        };
        /// <summary>
        /// RebarSpacingType and RebarExcludeType build their lists from nested enums of
        /// Tekla.Structures.Model.BaseRebarGroup.
        /// </summary>
        public static readonly GH_InstanceDescription RebarSpacingType = new GH_InstanceDescription
        {
            Name = @"间距类型",
            NickName = @"T",
            Description = "钢筋间距类型:\n" + EnumHelpers.EnumToString<Tekla.Structures.Model.BaseRebarGroup.RebarGroupSpacingTypeEnum>("\n") + "\n你可右键设置.",
        };
        public static readonly GH_InstanceDescription RebarExcludeType = new GH_InstanceDescription
        {
            Name = @"排除类型",
            NickName = @"E",
            Description = "钢筋排除类型:\n" + EnumHelpers.EnumToString<Tekla.Structures.Model.BaseRebarGroup.ExcludeTypeEnum>("\n") + "\n你可右键设置.",
        };
        /// <summary>
        /// When set, the rebar group is created as a spiral instead of as several polygons.
        /// </summary>
        public readonly static GH_InstanceDescription SpiralStirrups = new GH_InstanceDescription
        {
            Name = @"螺旋",
            NickName = @"Sl",
            Description = @"将钢筋组创建为螺旋，而不是多个多边形。",
        };
        /// <summary>
        /// StirrupType uses RebarGroup.RebarGroupStirrupTypeEnum and CircularStirrupType uses
        /// CircleRebarGroup.CircleRebarGroupStirrupTypeEnum. The NickNames ST and CT keep the two
        /// apart.
        /// </summary>
        public static readonly GH_InstanceDescription StirrupType = new GH_InstanceDescription
        {
            Name = @"箍筋类型",
            NickName = @"ST",
            Description = "箍筋类型:\n" +
                EnumHelpers.EnumToString<Tekla.Structures.Model.RebarGroup.RebarGroupStirrupTypeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription CircularStirrupType = new GH_InstanceDescription
        {
            Name = @"箍筋类型",
            NickName = @"CT",
            Description = "圆形箍筋类型:\n" +
                EnumHelpers.EnumToString<Tekla.Structures.Model.CircleRebarGroup.CircleRebarGroupStirrupTypeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        /// <summary>
        /// HookShape, StartHookShape and EndHookShape all list RebarHookData.RebarHookShapeEnum.
        /// The start and end fields add 1 and 2 to the NickNames S, A, R and L.
        /// </summary>
        public static readonly GH_InstanceDescription HookShape = new GH_InstanceDescription
        {
            Name = @"形状",
            NickName = @"S",
            Description = "钩子形状:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.RebarHookData.RebarHookShapeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription HookAngle = new GH_InstanceDescription
        {
            Name = @"角度",
            NickName = @"A",
            Description = @"钩子角度",
        };
        public static readonly GH_InstanceDescription HookRadius = new GH_InstanceDescription
        {
            Name = @"半径",
            NickName = @"R",
            Description = @"钩子半径",
        };
        public static readonly GH_InstanceDescription HookLength = new GH_InstanceDescription
        {
            Name = @"长度",
            NickName = @"L",
            Description = @"钩子长度",
        };
        public static readonly GH_InstanceDescription StartHookShape = new GH_InstanceDescription
        {
            Name = @"形状起始",
            NickName = @"S1",
            Description = "钩子形状起始:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.RebarHookData.RebarHookShapeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription StartHookAngle = new GH_InstanceDescription
        {
            Name = @"角度起始",
            NickName = @"A1",
            Description = @"钩子角度起始",
        };
        public static readonly GH_InstanceDescription StartHookRadius = new GH_InstanceDescription
        {
            Name = @"半径起始",
            NickName = @"R1",
            Description = @"钩子半径起始",
        };
        public static readonly GH_InstanceDescription StartHookLength = new GH_InstanceDescription
        {
            Name = @"长度起始",
            NickName = @"L1",
            Description = @"钩子长度起始",
        };
        public static readonly GH_InstanceDescription EndHookShape = new GH_InstanceDescription
        {
            Name = @"形状结束",
            NickName = @"S2",
            Description = "钩子形状结束:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.RebarHookData.RebarHookShapeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription EndHookAngle = new GH_InstanceDescription
        {
            Name = @"角度结束",
            NickName = @"A2",
            Description = @"钩子角度结束",
        };
        public static readonly GH_InstanceDescription EndHookRadius = new GH_InstanceDescription
        {
            Name = @"半径结束",
            NickName = @"R2",
            Description = @"钩子半径结束",
        };
        public static readonly GH_InstanceDescription EndHookLength = new GH_InstanceDescription
        {
            Name = @"长度结束",
            NickName = @"L2",
            Description = @"钩子长度结束",
        };
        /// <summary>
        /// Several values set a different offset for each leg.
        /// </summary>
        public static readonly GH_InstanceDescription OnPlaneOffsets = new GH_InstanceDescription
        {
            Name = @"平面上",
            NickName = @"O",
            Description = @"平面偏移。提供多个值，为每个支腿设置不同的偏移。",
        };
        /// <summary>
        /// Two values set separate offsets from the start plane and the end plane.
        /// StartFromPlaneOffset and EndFromPlaneOffset hold the text for those two values as
        /// separate inputs.
        /// </summary>
        public static readonly GH_InstanceDescription FromPlaneOffset = new GH_InstanceDescription
        {
            Name = @"从平面",
            NickName = @"F",
            Description = @"从平面偏移。提供两个值，以设置钢筋组相对于起点平面和终点平面的单独偏移。",
        };
        public static readonly GH_InstanceDescription StartFromPlaneOffset = new GH_InstanceDescription
        {
            Name = @"从平面起点",
            NickName = @"FS",
            Description = @"从钢筋组的平面偏移开始"
        };
        public static readonly GH_InstanceDescription EndFromPlaneOffset = new GH_InstanceDescription
        {
            Name = @"从平面终点",
            NickName = @"FE",
            Description = @"钢筋组的“从平面结束”偏移"
        };
        public static readonly GH_InstanceDescription StartPointOffsetValue = new GH_InstanceDescription
        {
            Name = @"起点",
            NickName = @"S",
            Description = @"起点偏移值"
        };
        /// <summary>
        /// The start and end offset types both come from
        /// Tekla.Structures.Model.Reinforcement.RebarOffsetTypeEnum.
        /// </summary>
        public static readonly GH_InstanceDescription StartPointOffsetType = new GH_InstanceDescription
        {
            Name = @"起点类型",
            NickName = @"ST",
            Description = "起点偏移类型:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.Reinforcement.RebarOffsetTypeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription EndPointOffsetValue = new GH_InstanceDescription
        {
            Name = @"终点",
            NickName = @"E",
            Description = @"终点偏移值"
        };
        public static readonly GH_InstanceDescription EndPointOffsetType = new GH_InstanceDescription
        {
            Name = @"终点类型",
            NickName = @"ET",
            Description = "终点偏移类型:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.Reinforcement.RebarOffsetTypeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };

        /// <summary>
        /// This is the part that is cut or fitted, shared by the cut and fitting components.
        /// </summary>
        public static readonly GH_InstanceDescription CuttingFatherPart = new GH_InstanceDescription
        {
            Name = @"零件",
            NickName = @"P",
            Description = @"要切割或安装的零件"
        };
        public static readonly GH_InstanceDescription OperativePart = new GH_InstanceDescription
        {
            Name = @"切割零件",
            NickName = @"C",
            Description = @"切割（操作）零件"
        };
        /// <summary>
        /// When set, the cutting (operative) part is deleted after the cut operation.
        /// </summary>
        public static readonly GH_InstanceDescription DeleteOperativePart = new GH_InstanceDescription
        {
            Name = @"删除",
            NickName = @"D",
            Description = @"切割操作后删除切割（操作）零件"
        };
        public static readonly GH_InstanceDescription FlipPlane = new GH_InstanceDescription
        {
            Name = @"翻转",
            NickName = @"F",
            Description = @"翻转剖切面以更改要删除的边"
        };
        /// <summary>
        /// The colour list comes from ControlLine.ControlLineColorEnum, although the descriptor
        /// applies to every construction object.
        /// </summary>
        public static readonly GH_InstanceDescription ControlObjectColor = new GH_InstanceDescription
        {
            Name = @"颜色",
            NickName = @"C",
            Description = "构造对象颜色:\n" + EnumHelpers.EnumToString<Tekla.Structures.Model.ControlLine.ControlLineColorEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        /// <summary>
        /// The line-type range is written as literal text (1 to 5), not produced from an enum.
        /// </summary>
        public static readonly GH_InstanceDescription ControlObjectLineType = new GH_InstanceDescription
        {
            Name = @"线型",
            NickName = @"L",
            Description = "构造对象线型:\n实线 = 1 ... 点线 = 5:\n您可以单击鼠标右键进行设置。"
        };
        /// <summary>
        /// This is the variant shown when line types are not available. Its text states the Tekla
        /// version the setting requires.
        /// </summary>
        public static readonly GH_InstanceDescription ControlObjectLineTypeUnavailable = new GH_InstanceDescription
        {
            Name = @"线型",
            NickName = @"L",
            Description = @"构造对象线类型。要求Tekla Structures 2019或更新版本生效。"
        };
        /// <summary>
        /// The surface treatment type and colour lists come from the
        /// SurfaceTreatment.SurfaceTypeEnum and SurfaceTreatment.SurfaceColorEnum enums.
        /// </summary>
        public static readonly GH_InstanceDescription SurfaceTreatmentType = new GH_InstanceDescription
        {
            Name = @"类型",
            NickName = @"T",
            Description = "表面处理类型:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.SurfaceTreatment.SurfaceTypeEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };
        public static readonly GH_InstanceDescription SurfaceTreatmentThickness = new GH_InstanceDescription
        {
            Name = @"厚度",
            NickName = @"D",
            Description = @"表面处理厚度"
        };
        public static readonly GH_InstanceDescription SurfaceTreatmentColor = new GH_InstanceDescription
        {
            Name = @"颜色",
            NickName = @"C",
            Description = "表面处理颜色:\n" +
            EnumHelpers.EnumToString<Tekla.Structures.Model.SurfaceTreatment.SurfaceColorEnum>("\n") + "\n您可以单击鼠标右键进行设置。",
        };

        public readonly static GH_InstanceDescription Output = new GH_InstanceDescription
        {
            Name = @"输出",
            NickName = @"O",
            Description = @"输出"
        };

        /// <summary>
        /// Its Name reads 禁用 (disabled) rather than output. The description tells the user to set
        /// the RunInBackground option to False to enable it.
        /// </summary>
        public readonly static GH_InstanceDescription AsyncOutput = new GH_InstanceDescription
        {
            Name = @"禁用",
            NickName = @"D",
            Description = @"要启用此输出，请右键单击组件，并将 在后台运行 设置为 False"
        };

        public readonly static GH_InstanceDescription TeklaPoint = new GH_InstanceDescription
        {
            Name = @"T点",
            NickName = @"P",
            Description = @"Tekla点",
        };
        /// <summary>
        /// TeklaModelObject uses the NickName MO, the same as ModelObjectParam.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaModelObject = new GH_InstanceDescription
        {
            Name = @"对象",
            NickName = @"MO",
            Description = @"Tekla模型对象"
        };
        public static readonly GH_InstanceDescription TeklaPart = new GH_InstanceDescription
        {
            Name = @"T零件",
            NickName = @"P",
            Description = @"Tekla零件"
        };
        /// <summary>
        /// TeklaBeam and TeklaBeams are identical in every field. TeklaBeamInput widens the
        /// description to columns, footings and panels.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaBeam = new GH_InstanceDescription
        {
            Name = @"T梁",
            NickName = @"B",
            Description = @"Tekla梁"
        };
        public static readonly GH_InstanceDescription TeklaBeamInput = new GH_InstanceDescription
        {
            Name = @"T梁",
            NickName = @"B",
            Description = @"Tekla梁、柱、基脚或面板"
        };
        public static readonly GH_InstanceDescription TeklaBeams = new GH_InstanceDescription
        {
            Name = @"T梁",
            NickName = @"B",
            Description = @"Tekla梁"
        };
        public static readonly GH_InstanceDescription TeklaPolyBeam = new GH_InstanceDescription
        {
            Name = @"多边梁",
            NickName = @"B",
            Description = @"Tekla多边梁"
        };
        public static readonly GH_InstanceDescription TeklaColumn = new GH_InstanceDescription
        {
            Name = @"柱",
            NickName = @"C",
            Description = @"Tekla柱"
        };
        public static readonly GH_InstanceDescription TeklaPanel = new GH_InstanceDescription
        {
            Name = @"面板",
            NickName = @"P",
            Description = @"Tekla面板"
        };
        public static readonly GH_InstanceDescription TeklaPlate = new GH_InstanceDescription
        {
            Name = @"板",
            NickName = @"P",
            Description = @"Tekla板"
        };
        /// <summary>
        /// TeklaPlateInput covers plates and slabs. TeklaPlate, TeklaBentPlate and TeklaLoftedPlate
        /// share the Name 板 and the NickName P and differ only in description.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaPlateInput = new GH_InstanceDescription
        {
            Name = @"板",
            NickName = @"P",
            Description = @"Tekla板或厚板"
        };
        public static readonly GH_InstanceDescription TeklaBentPlate = new GH_InstanceDescription
        {
            Name = @"板",
            NickName = @"P",
            Description = @"Tekla弯板"
        };
        public static readonly GH_InstanceDescription TeklaLoftedPlate = new GH_InstanceDescription
        {
            Name = @"板",
            NickName = @"P",
            Description = @"Tekla放样板"
        };
        /// <summary>
        /// TeklaSlab and TeklaLoftedSlab share the Name 厚板 and the NickName S.
        /// </summary>
        public readonly static GH_InstanceDescription TeklaSlab = new GH_InstanceDescription
        {
            Name = @"厚板",
            NickName = @"S",
            Description = @"Tekla厚板"
        };
        public readonly static GH_InstanceDescription TeklaLoftedSlab = new GH_InstanceDescription
        {
            Name = @"厚板",
            NickName = @"S",
            Description = @"Tekla放样厚板"
        };
        public static readonly GH_InstanceDescription TeklaFooting = new GH_InstanceDescription
        {
            Name = @"基脚",
            NickName = @"F",
            Description = @"Tekla基脚"
        };
        public static readonly GH_InstanceDescription TeklaPadFooting = new GH_InstanceDescription
        {
            Name = @"平台基脚",
            NickName = @"P",
            Description = @"Tekla平台基脚"
        };
        public static readonly GH_InstanceDescription TeklaStripFooting = new GH_InstanceDescription
        {
            Name = @"条形基脚",
            NickName = @"S",
            Description = @"Tekla条形基脚"
        };

        public static readonly GH_InstanceDescription TeklaItem = new GH_InstanceDescription
        {
            Name = @"荷载",
            NickName = @"I",
            Description = @"Tekla荷载"
        };

        public static readonly GH_InstanceDescription TeklaBolt = new GH_InstanceDescription
        {
            Name = @"螺栓",
            NickName = @"B",
            Description = @"Tekla螺栓"
        };
        public static readonly GH_InstanceDescription TeklaSingleRebar = new GH_InstanceDescription
        {
            Name = @"钢筋",
            NickName = @"R",
            Description = @"Tekla钢筋"
        };
        /// <summary>
        /// TeklaSingleRebar and TeklaRebarGroup both use the NickName R.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaRebarGroup = new GH_InstanceDescription
        {
            Name = @"钢筋组",
            NickName = @"R",
            Description = @"Tekla钢筋组"
        };
        public static readonly GH_InstanceDescription TeklaAssembly = new GH_InstanceDescription
        {
            Name = @"装配体",
            NickName = @"A",
            Description = @"Tekla装配体"
        };
        public static readonly GH_InstanceDescription TeklaCastUnit = new GH_InstanceDescription
        {
            Name = @"铸造单元",
            NickName = @"CU",
            Description = @"Tekla铸造单元"
        };
        public static readonly GH_InstanceDescription TeklaComponent = new GH_InstanceDescription
        {
            Name = @"组件",
            NickName = @"C",
            Description = @"Tekla组件"
        };
        public static readonly GH_InstanceDescription TeklaGrid = new GH_InstanceDescription
        {
            Name = @"轴网",
            NickName = @"G",
            Description = @"Tekla轴网"
        };

        /// <summary>
        /// The cut-part, cut-plane and edge-chamfer outputs all use the NickName C, as do
        /// TeklaControlObject and TeklaComponent.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaBooleanPart = new GH_InstanceDescription
        {
            Name = @"切割零件",
            NickName = @"C",
            Description = @"Tekla切割零件"
        };
        public static readonly GH_InstanceDescription TeklaCutPlane = new GH_InstanceDescription
        {
            Name = @"切割平面",
            NickName = @"C",
            Description = @"Tekla切割平面"
        };
        public static readonly GH_InstanceDescription TeklaEdgeChamfer = new GH_InstanceDescription
        {
            Name = @"边倒角",
            NickName = @"C",
            Description = @"Tekla边倒角"
        };
        public static readonly GH_InstanceDescription TeklaFitting = new GH_InstanceDescription
        {
            Name = @"基脚",
            NickName = @"F",
            Description = @"Tekla基脚"
        };

        public static readonly GH_InstanceDescription TeklaControlObject = new GH_InstanceDescription
        {
            Name = @"构造对象",
            NickName = @"C",
            Description = @"Tekla构造对象"
        };
        /// <summary>
        /// The treatment output uses T and the surface output uses S, matching the two creators
        /// that share the NickName Surface.
        /// </summary>
        public static readonly GH_InstanceDescription TeklaSurfaceTreatment = new GH_InstanceDescription
        {
            Name = @"处理",
            NickName = @"T",
            Description = @"Tekla表面处理"
        };
        public static readonly GH_InstanceDescription TeklaSurfaceObject = new GH_InstanceDescription
        {
            Name = @"表面",
            NickName = @"S",
            Description = @"Tekla表面"
        };
    }
}
