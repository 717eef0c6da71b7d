using System;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

using Rhino;

namespace FieldComponents
{
    /// <summary>
    /// GH_Component plugin that constructs a <see cref="SymbolDisplay"/> instance.
    /// </summary>
    public class Component_CreateAdvancedPointShaderDisplay : GH_Component
    {
        #region Fields

        private bool _degrees;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Component_CreateAdvancedPointShaderDisplay"/> class.
        /// </summary>
        public Component_CreateAdvancedPointShaderDisplay()
          : base("符号(高级)",
                "SymAdv",
                "高级符号显示属性",
                "显示", "Preview")
        { }

        #endregion Constructors

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Grasshopper.</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The default 11 matches SymbolStyle.标签.
            pManager.AddIntegerParameter(
              name: "样式",
              nickname: "X",
              description: "符号样式",
              access: GH_ParamAccess.item,
              defaultValue: 11);

            pManager.AddNumberParameter(
              name: "主尺寸",
              nickname: "S1",
              description: "符号尺寸",
              access: GH_ParamAccess.item,
              defaultValue: 20.0);

            pManager.AddNumberParameter(
              name: "次尺寸",
              nickname: "S2",
              description: "替代尺寸或偏移(取决于样式)。",
              access: GH_ParamAccess.item,
              defaultValue: 10.0);

            pManager.AddAngleParameter(
              name: "旋转",
              nickname: "R",
              description: "旋转角度",
              access: GH_ParamAccess.item,
              defaultValue: 0.0);

            pManager.AddColourParameter(
              name: "填充",
              nickname: "Cf",
              description: "填充色",
              access: GH_ParamAccess.item,
              defaultValue: System.Drawing.Color.YellowGreen);

            pManager.AddColourParameter(
              name: "边",
              nickname: "Ce",
              description: "边色彩",
              access: GH_ParamAccess.item,
              defaultValue: System.Drawing.Color.DarkGreen);

            pManager.AddNumberParameter(
              name: "宽度",
              nickname: "W",
              description: "边宽",
              access: GH_ParamAccess.item,
              defaultValue: 2.0);

            pManager.AddBooleanParameter(
              name: "调整",
              nickname: "A",
              description: "基于视图调整外观尺寸",
              access: GH_ParamAccess.item,
              defaultValue: false);

            // Input 0 shares its style presets with the simple symbol component, so both offer the
            // same choice of values.
            Component_CreateSimplePointShaderDisplay.AssignStylePresets(pManager[0] as Param_Integer);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        /// <param name="pManager">Grasshopper.</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(
              param: new Parameter_SymbolDisplayProperties(),
              name: "符号显示",
              nickname: "D",
              description: "符号显示属性",
              access: GH_ParamAccess.item);
        }

        /// <summary>
        /// Invoked immediately before <see cref="SolveInstance"/> is called 
        /// giving you an opportunity to do some unit conversions before the
        /// solution callback is invoked.
        /// Use this to cache heavy data, if any, which is used in subsequent
        /// calls to <see cref="SolveInstance"/> as input arguments.
        /// </summary>
        protected override void BeforeSolveInstance()
        {
            // Read once per solution because the angle unit is a setting on the rotation input,
            // not part of the data. Without it, a value entered in degrees would be used as
            // radians.
            _degrees = (Params.Input[3] as Param_Number)?.UseDegrees ?? false;
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">Grasshopper.</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Placeholder values. Every input must be read successfully before any of them is
            // used, so these are never passed to the display.
            int style = -1;
            double primary = 0;
            double secondary = 0;
            double rotation = 0;
            System.Drawing.Color fill = System.Drawing.Color.Empty;
            System.Drawing.Color edge = System.Drawing.Color.Empty;
            double width = 0;
            bool displayUnits = false;

            // Each read returns early on failure, so one missing input leaves output D empty
            // rather than building a partly filled display.
            if (!DA.GetData(0, ref style)) return;
            if (!DA.GetData(1, ref primary)) return;
            if (!DA.GetData(2, ref secondary)) return;
            if (!DA.GetData(3, ref rotation)) return;
            if (!DA.GetData(4, ref fill)) return;
            if (!DA.GetData(5, ref edge)) return;
            if (!DA.GetData(6, ref width)) return;
            if (!DA.GetData(7, ref displayUnits)) return;

            // A zero or negative main size produces no output at all, so downstream components
            // receive nothing for this iteration.
            if (primary <= 0.0)
                return;

            // Rotation is stored in radians. It is converted only when the input is set to
            // degrees, so 90 becomes about 1.5708.
            if (_degrees)
                rotation = RhinoMath.ToRadians(rotation);

            var symbol = SymbolStyle.图钉;
            if (Enum.IsDefined(typeof(SymbolStyle), style)) symbol = (SymbolStyle)style;
            else AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无有效的符号样式");
            // Sizes, width and rotation are narrowed from double to float here. Extra precision is
            // dropped.
            var symbolDisplay = new SymbolDisplay
            {
                WorldSpace = displayUnits,
                Style = symbol,
                PrimaryRadius = (float)primary,
                SecondaryRadius = (float)secondary,
                FillColour = fill,
                EdgeColour = edge,
                EdgeWidth = (float)width,
                Rotation = (float)rotation,
            };
            // Exactly one display item is set per solve iteration.
            DA.SetData(0, symbolDisplay);
        }

        #region Properties

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // The document identifies the component by this ID. Changing it would break saved
            // definitions that use this component.
            get { return new Guid("{E5C82975-8011-412C-B56D-BB7FC9E7F28D}"); }
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.AdvancedSymbol_24x24;
            }
        }

        /// <summary>
        /// Places the component in the tertiary group and keeps it obscured from the main toolbar.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

        #endregion Properties
    }
}
