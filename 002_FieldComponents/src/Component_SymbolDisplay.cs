using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

using Rhino.Geometry;
using Rhino.Display;

namespace FieldComponents
{
    /// <summary>
    /// GH_Component plugin that displays SymbolDisplay instances over a set of points.
    /// </summary>
    public class Component_SymbolDisplay : GH_Component
    {
        #region Fields

        /// <summary>
        /// Starts empty and is reset before every solution.
        /// </summary>
        private BoundingBox _clip = BoundingBox.Empty;
        /// <summary>
        /// Maps each display style to all the points drawn with it. It is rebuilt on every
        /// solution.
        /// </summary>
        private readonly Dictionary<SymbolDisplay, List<Point3d>> _symbols = new Dictionary<SymbolDisplay, List<Point3d>>();

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Component_SymbolDisplay"/> class.
        /// </summary>
        public Component_SymbolDisplay()
          : base("符号显示",
                "Symbol",
                "显示符号",
                "显示", "Preview")
        { }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Grasshopper.</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            var ppar_Symbol = new Parameter_SymbolDisplayProperties();

            pManager.AddPointParameter(
              name: "位置",
              nickname: "P",
              description: "符号位置",
              access: GH_ParamAccess.item);

            pManager.AddParameter(
              param: ppar_Symbol,
              name: "显示",
              nickname: "D",
              description: ppar_Symbol.Description,
              access: GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        /// <param name="pManager">Grasshopper.</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        { }

        /// <summary>
        /// Invoked immediately before <see cref="SolveInstance"/> is called 
        /// giving you an opportunity to do some unit conversions before the
        /// solution callback is invoked.
        /// Use this to cache heavy data, if any, which is used in subsequent
        /// calls to <see cref="SolveInstance"/> as input arguments.
        /// </summary>
        protected override void BeforeSolveInstance()
        {
            // Cleared before each solution so that points from the previous run are not drawn or
            // included in the clipping box.
            _clip = BoundingBox.Empty;
            _symbols.Clear();
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">Grasshopper.</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            SymbolDisplay symbolDisplay = null;

            var position = Point3d.Unset;

            if (!DA.GetData(0, ref position)) return;
            if (!DA.GetData(1, ref symbolDisplay)) return;

            // Unset or otherwise invalid points are skipped entirely. They neither grow the
            // clipping box nor get drawn.
            if (!position.IsValid) return;
            if (!symbolDisplay.IsValid) return;

            // The box only grows within a solution, so it covers every accepted point across all
            // iterations.
            _clip = BoundingBox.Union(_clip, position);

            // Points are grouped by display style, so each distinct style costs one draw call
            // however many points use it. Whether two styles share a group depends on
            // SymbolDisplay's equality.
            if (_symbols.TryGetValue(symbolDisplay, out var points))
            {
                points.Add(position);
                return;
            }

            points = new List<Point3d>();
            points.Add(position);
            _symbols.Add(symbolDisplay, points);
        }

        /// <summary>
        /// Allows the GH_Document to gather a collective bounding box for clipping.
        /// </summary>
        public override BoundingBox ClippingBox
        {
            get
            {
                // A locked component contributes no extent to the document's clipping box.
                if (Locked)
                    return BoundingBox.Empty;

                return _clip;
            }
        }

        /// <summary>
        /// Draws extra viewport stuff.
        /// </summary>
        /// <param name="args">Grasshopper.</param>
        public override void DrawViewportWires(IGH_PreviewArgs args)
        {
            // Nothing is drawn while the component is locked or while no valid point has been
            // collected.
            if (Locked) return;
            if (_symbols.Count == 0) return;

            foreach (var kvp in _symbols)
            {
                var primDisplay = kvp.Key;
                // The world-space flag is inverted because this argument expects the opposite
                // sense.
                args.Display.DrawPoints(
                    kvp.Value,
                    (PointStyle)primDisplay.Style,
                    primDisplay.EdgeColour,
                    primDisplay.FillColour,
                    primDisplay.PrimaryRadius,
                    primDisplay.EdgeWidth,
                    primDisplay.SecondaryRadius,
                    primDisplay.Rotation,
                    !primDisplay.WorldSpace,
                    true);
            }
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // The document identifies the component by this ID. Changing it would break saved
            // definitions that use this component.
            get { return new Guid("{62D5EAD4-53C4-4D0B-B5CE-6BD6E0850AB8}"); }
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.SymbolDisplay_24x24;
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;
        #endregion Properties
    }
}
