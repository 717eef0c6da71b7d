/*
 * Provides a canvas slider that evaluates every incoming curve at one shared fraction of its arc
 * length and outputs the resulting points. The attributes class draws the rail and grip and turns
 * grip drags into writes of Owner.Parameter. Each write is followed by ExpireSolution, which
 * reruns CollectVolatileData_FromSources. That method rebuilds the output tree and the cached
 * preview points from the current fraction. Context-menu presets follow the same path of setting
 * the fraction and then expiring. The fraction is persisted both through Write/Read and through
 * SaveState/LoadState.
 */
using Grasshopper;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using GH_IO.Serialization;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    // ReSharper disable once InconsistentNaming
    public class Attributes_CurvePointAt : GH_ResizableAttributes<Component_CurvePointAt>
    {
        #region drag
        /// <summary>
        /// Drag state machine: 0 means idle, 1 means the button went down on the grip but nothing
        /// has moved yet, and 2 means an active drag.
        /// </summary>
        int _drag;
        /// <summary>
        /// Mouse position and fraction captured at mouse-down, so each move computes an offset from
        /// the drag start rather than accumulating small deltas.
        /// </summary>
        PointF _preDragPoint;
        double _preDragParameter;
        #endregion

        GH_Capsule _capsule;

        /// <summary>
        /// Track area in canvas pixels, recomputed by Layout; the grip slides inside it.
        /// </summary>
        Rectangle _rail;
        /// <summary>
        /// Grip rectangle; its X position encodes the current fraction along the free width of the
        /// rail.
        /// </summary>
        Rectangle _grip;

        #region constructors
        public Attributes_CurvePointAt(Component_CurvePointAt owner)
            : base(owner)
        {
            Pivot = new PointF(0.0f, 0.0f);
            // Starting size only; Layout enforces the minimum width and forces the height to
            // MinimumSize.Height.
            Bounds = new RectangleF(0.0F, 0.0F, 120.0f, 20.0f);
        }
        #endregion

        /// <summary>
        /// Sizing borders only on the left and right, so the slider can be resized horizontally but
        /// not vertically.
        /// </summary>
        protected override Padding SizingBorders
        {
            get { return new Padding(8, 0, 8, 0); }
        }

        protected override Size MinimumSize
        {
            get { return new Size(80, 20); }
        }

        #region user input

        public override GH_ObjectResponse RespondToMouseDown(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            if (e.Button == MouseButtons.Left)
            {
                // Rectangle.Contains takes integer points, so the float canvas location is rounded
                // before the hit test.
                var grip_location = System.Drawing.Point.Round(e.CanvasLocation);
                if (_grip.Contains(grip_location))
                {
                    _drag = 1;
                    _preDragPoint = e.CanvasLocation;
                    _preDragParameter = Owner.Parameter;
                    // Capture keeps mouse move and mouse up routed to these attributes even when
                    // the cursor leaves the grip.
                    return GH_ObjectResponse.Capture;
                }
            }

            return base.RespondToMouseDown(sender, e);
        }

        public override GH_ObjectResponse RespondToMouseMove(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            // The first move of a press switches to the dragging state, so autosave and the undo
            // record happen once per drag rather than on every move.
            if (_drag == 1
                && e.Button == MouseButtons.Left)
            {
                _drag = 2;
                Owner.TriggerAutoSave(Owner.InstanceGuid);
                Owner.RecordUndoEvent("曲线点绘制");
            }

            if (_drag > 1
             && e.Button == MouseButtons.Left)
            {
                var dx = e.CanvasX - _preDragPoint.X;
                // With the default 120-pixel bounds, the rail is 100 wide and the grip 30, leaving
                // 70. A 35-pixel drag then adds 0.5, so a start of 0.2 becomes 0.7.
                var available_width = _rail.Width - _grip.Width;
                var dt = dx / available_width;
                var t = _preDragParameter + dt;

                // The fraction is clamped to 0..1 and rounded to three decimals, matching the
                // rounding done by the Parameter setter.
                if (t < 0) { t = 0; }
                if (t > 1) { t = 1; }
                t = Math.Round(t, 3);
                Owner.Parameter = t;

                // Recomputes the points for the new fraction; Layout also reads Parameter, so the
                // grip follows the mouse.
                Owner.ExpireSolution(true);

                return GH_ObjectResponse.Handled;
            }

            return base.RespondToMouseMove(sender, e);
        }

        public override GH_ObjectResponse RespondToMouseUp(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            // Ends the drag and releases the capture taken in RespondToMouseDown; a press that
            // never moved also resets here.
            if (_drag > 0)
            {
                _drag = 0;
                return GH_ObjectResponse.Release;
            }

            return base.RespondToMouseUp(sender, e);
        }
        #endregion

        #region rendering and layout

        public override void ExpireLayout()
        {
            base.ExpireLayout();
            // Discarding the capsule makes PrepareForRender rebuild it against the new Bounds.
            _capsule = null;
        }

        protected override void Layout()
        {
            // Width never drops below 80, and the height is always MinimumSize.Height (20).
            var w = Math.Max(Bounds.Width, MinimumSize.Width);
            var h = MinimumSize.Height;

            Bounds = new RectangleF(Pivot, new SizeF(w, h));

            _rail = GH_Convert.ToRectangle(Bounds);
            // Shrinking by 10 horizontally and 2 vertically leaves a margin for the capsule's
            // grips: 120x20 bounds give a 100x16 rail.
            _rail.Inflate(-10, -2);

            _grip = _rail;
            var grip_width = 30;

            _grip.Width = grip_width;

            var available_width = _rail.Width - grip_width;
            // The grip's left edge sits at the fraction of the free width. For example, a fraction
            // of 0.5 on a 100-wide rail with a 30-wide grip gives an offset of 35.
            var dx = available_width * base.Owner.Parameter;

            _grip.X = (int)(_rail.X + dx);
        }

        protected override void PrepareForRender(GH_Canvas canvas)
        {
            if (_capsule is null)
            {
                var palette = GH_CapsuleRenderEngine.GetImpliedPalette(Owner);
                _capsule = GH_Capsule.CreateCapsule(Bounds, palette);
                _capsule.AddInputGrip(InputGrip.Y);
                _capsule.AddOutputGrip(OutputGrip.Y);
            }
        }

        protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)
        {
            if (channel == GH_CanvasChannel.Wires)
            {
                // Only incoming wires are drawn, since the capsule has an input grip and the
                // output wires are drawn by their receivers.
                base.RenderIncomingWires(canvas.Painter, Owner.Sources, Owner.WireDisplay);
            }

            if (channel == GH_CanvasChannel.Objects)
            {
                _capsule.Render(graphics, Selected, Owner.Locked, Owner.Hidden);

                // A semi-transparent white fill (alpha 150) lets the capsule colour show through
                // the rail.
                var brush = new SolidBrush(Color.FromArgb(150, Color.White));
                graphics.FillRectangle(brush, _rail);
                brush.Dispose();

                //  shadow around the rail.
                GH_GraphicsUtil.ShadowRectangle(graphics, _rail, 8, 30);

                //  shadows into the holder.
                graphics.SetClip(_rail);
                // Inner shadows on both sides of the grip are clipped to the rail, so they stay
                // inside the track.
                GH_GraphicsUtil.ShadowVertical(graphics, _grip.X, _rail.Y, _rail.Bottom, 15, false, 50);
                GH_GraphicsUtil.ShadowVertical(graphics, _grip.Right, _rail.Y, _rail.Bottom, 15, true, 50);
                graphics.ResetClip();

                graphics.FillRectangle(Brushes.White, _grip);
                graphics.DrawRectangle(Pens.Black, _grip);

                // The grip label shows the fraction to three decimals, the same precision that
                // Parameter stores.
                var s = string.Format("{0:0.000}", Owner.Parameter);
                var f = new StringFormat(StringFormatFlags.NoWrap)
                {
                    Trimming = StringTrimming.EllipsisCharacter,
                    Alignment = StringAlignment.Center,
                    LineAlignment = StringAlignment.Center
                };
                graphics.DrawString(s, GH_FontServer.StandardAdjusted, Brushes.Black, _grip, f);

                // The rail outline is drawn last so it stays on top of the shadows and the grip.
                graphics.DrawRectangle(Pens.Black, _rail);
            }
        }
        #endregion
    }

    public class Component_CurvePointAt : GH_Param<GH_Point>, IGH_StateAwareObject, IGH_PreviewObject
    {
        /// <summary>
        /// Fraction of arc length, from 0 to 1, at which each curve is evaluated; 0.5 is the
        /// curve's midpoint by length.
        /// </summary>
        double _parameter = 0.5;
        /// <summary>
        /// Cache of all evaluated points, kept only for viewport preview and rebuilt on each
        /// collection.
        /// </summary>
        private readonly List<Point3d> _points = new List<Point3d>();
        /// <summary>
        /// Gets the clipping box that was produced by the output points.
        /// </summary>
        public BoundingBox ClippingBox { get; private set; } = BoundingBox.Empty;

        public Component_CurvePointAt()
            : base(new GH_InstanceDescription("曲线上点", "CurvePoint", "求曲线上的特定位置。", "曲线", "Analysis"))
        {
        }

        /// <summary>
        /// Replaces the default parameter attributes with the slider, so the object is always drawn
        /// as a rail and grip.
        /// </summary>
        public override void CreateAttributes()
        {
            m_attributes = new Attributes_CurvePointAt(this);
        }

        public double Parameter
        {
            get { return _parameter; }
            // Values are rounded to three decimals on set; for example, 2.0/3.0 is stored as
            // 0.667.
            set { _parameter = Math.Round(value, 3); }
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        /// <summary>
        /// Disables icon display mode, so the slider is shown even when the canvas draws objects as
        /// icons.
        /// </summary>
        public override bool IconCapableUI => false;
        protected override Bitmap Icon => Properties.Resources.CurvePointAt_24x24;

        public override Guid ComponentGuid
        {
            get { return new Guid("{7F6A9D34-0470-4bb7-AADD-07496BCBE572}"); }
        }

        /// <summary>
        /// Preset items each set Parameter and expire the solution, the same path that a drag
        /// takes.
        /// </summary>
        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            Menu_AppendWireDisplay(menu);
            Menu_AppendDisconnectWires(menu);

            Menu_AppendSeparator(menu);
            Menu_AppendItem(menu, "0(起始)", Menu_00Clicked);
            Menu_AppendItem(menu, "1/4(四分之一)", Menu_025Clicked);
            Menu_AppendItem(menu, "1/3(三分之一))", Menu_13Clicked);
            Menu_AppendItem(menu, "1/2(中间)", Menu_05Clicked);
            Menu_AppendItem(menu, "2/3(三分之二)", Menu_23Clicked);
            Menu_AppendItem(menu, "3/4(四分之三)", Menu_075Clicked);
            Menu_AppendItem(menu, "1.0(末尾)", Menu_10Clicked);
        }

        private void Menu_00Clicked(object sender, EventArgs e)
        {
            Parameter = 0;
            ExpireSolution(true);
        }
        private void Menu_025Clicked(object sender, EventArgs e)
        {
            Parameter = 0.25;
            ExpireSolution(true);
        }
        private void Menu_13Clicked(object sender, EventArgs e)
        {
            // Through the rounding setter this is stored as 0.333, not as an exact third.
            Parameter = 1.0 / 3.0;
            ExpireSolution(true);
        }
        private void Menu_05Clicked(object sender, EventArgs e)
        {
            Parameter = 0.5;
            ExpireSolution(true);
        }
        private void Menu_23Clicked(object sender, EventArgs e)
        {
            Parameter = 2.0 / 3.0;
            ExpireSolution(true);
        }
        private void Menu_075Clicked(object sender, EventArgs e)
        {
            Parameter = 0.75;
            ExpireSolution(true);
        }
        private void Menu_10Clicked(object sender, EventArgs e)
        {
            Parameter = 1.0;
            ExpireSolution(true);
        }

        /// <summary>
        /// Declares the object as an output-kind parameter.
        /// </summary>
        public override GH_ParamKind Kind => GH_ParamKind.output;

        protected override void CollectVolatileData_FromSources()
        {
            // All outputs and the preview state are reset first, so an object with no sources ends
            // up empty.
            ClippingBox = BoundingBox.Empty;
            _points.Clear();

            m_data.Clear();

            if (SourceCount == 0) return;

            foreach (var source in Sources)
            {
                // Each source is made to collect its own data before its tree is read.
                source.CollectData();

                if (source.Phase == GH_SolutionPhase.Failed || source.Phase == GH_SolutionPhase.Blank)
                {
                    continue;
                }

                var cbox = BoundingBox.Empty;

                for (var i = 0; i < source.VolatileData.PathCount; i++)
                {
                    var path = source.VolatileData.get_Path(i);
                    var branches = source.VolatileData.get_Branch(i);

                    // Empty branches are kept as empty paths, so the output tree has the same
                    // structure as the input.
                    if (branches.Count == 0)
                    {
                        m_data.EnsurePath(path);
                        continue;
                    }

                    foreach (var obj in branches)
                    {
                        // Null items stay null in place, keeping item indices aligned with the
                        // input branch.
                        if (obj is null)
                        {
                            m_data.Append(null, path);
                            continue;
                        }

                        Curve curve = null;

                        if (obj is GH_Curve ghcrv)
                        {
                            curve = ghcrv.Value;
                        }
                        else
                        {
                            // Items that are not already GH_Curve are tried through
                            // GH_Curve.CastFrom; if that fails, the item is skipped with an error
                            // message.
                            var gh = new GH_Curve();
                            if (gh.CastFrom(obj))
                            {
                                curve = gh.Value;
                            }
                        }

                        if (curve is null)
                        {
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"将数据从{((IGH_Goo)obj).TypeName}转换到曲线失败");
                            continue;
                        }

                        // NormalizedLengthParameter maps the length fraction to a curve parameter;
                        // for example, 0.5 gives the parameter at half the arc length, which is
                        // not the mid-domain value on unevenly parameterised curves.
                        if (!curve.NormalizedLengthParameter(_parameter, out var t))
                        {
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线无法被求值");
                            continue;
                        }

                        var point = curve.PointAt(t);

                        m_data.Append(new GH_Point(point), path);
                        _points.Add(point);
                        cbox.Union(point);
                    }
                }

                ClippingBox = cbox;
            }

            // Trims the lists after they are fully filled to release any extra capacity.
            m_data.TrimExcess();
            _points.TrimExcess();
        }

        public void LoadState(string state)
        {
            try
            {
                // SaveState writes round-trip format in the saving machine's culture; a comma is
                // read as the decimal separator, since a fraction carries no thousands grouping.
                if (double.TryParse(state.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out var t)) _parameter = t;
                else throw new Exception("无法解析数值: " + state);
            }
            catch (Exception ex)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "状态反序列化失败: " + ex.Message);
            }
        }

        public string SaveState()
        {
            // The round-trip format lets LoadState recover the exact double that was stored.
            return _parameter.ToString("R");
        }

        public void DrawViewportMeshes(IGH_PreviewArgs args)
        {
        }

        public void DrawViewportWires(IGH_PreviewArgs args)
        {
            // Locked objects and empty results draw no preview.
            if (Locked) return;

            if (_points.Count == 0) return;

            // Points are drawn at size 5, in the selected wire colour when the object is selected.
            if (Attributes.Selected)
            {
                args.Display.DrawPoints(_points, CentralSettings.PreviewPointStyle, 5, args.WireColour_Selected);
            }
            else
            {
                args.Display.DrawPoints(_points, CentralSettings.PreviewPointStyle, 5, args.WireColour);
            }
        }

        public bool Hidden { get; set; }
        public bool IsPreviewCapable => true;

        #region (de)serialization
        public override bool Write(GH_IWriter writer)
        {
            // The fraction is stored under the key "parameter", which Read reads back.
            writer.SetDouble("parameter", _parameter);

            return (base.Write(writer));
        }

        public override bool Read(GH_IReader reader)
        {
            // This assignment bypasses the Parameter setter, so the stored value is used without
            // rounding.
            _parameter = reader.GetDouble("parameter");

            return (base.Read(reader));
        }

        #endregion
    }
}
