/*
 * Canvas attributes that extend the position component's box with a 3×3 grid of buttons, one for
 * each pairing of a horizontal flag (Left, Center, Right) with a vertical one (Top, Mid, Bottom).
 * Layout enlarges the bounds and stores each button rectangle in a dictionary keyed by the
 * combined flags. Render draws the buttons and highlights the one equal to CurrentPosition, and a
 * left click on a button sets CurrentPosition, which expires the owner's solution. Clicks are
 * honoured only after a render has found the zoom level high enough to show the grid.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;

namespace AllaTo.Components
{
    public class PositionComponentAttributes : GH_ComponentAttributes
    {
        /// <summary>
        /// Flag values let a horizontal and a vertical member be OR-ed into one key, e.g. Left |
        /// Top = 9; Default (0) matches no button, so nothing is highlighted.
        /// </summary>
        [Flags]
        public enum Position
        {
            Default = 0,
            Left = 1,
            Center = 2,
            Right = 4,
            Top = 8,
            Mid = 16,
            Bottom = 32,
        }

        private Position _currentPosition;
        /// <summary>
        /// Set by Render from the zoom fade and read by RespondToMouseDown, so clicks are ignored
        /// while the grid is hidden.
        /// </summary>
        private bool _positionControlVisible;

        public Position CurrentPosition
        {
            get => _currentPosition;
            set
            {
                // Every assignment expires the owner's solution with recompute, even when the
                // value is unchanged.
                _currentPosition = value;
                Owner.ExpireSolution(true);
            }
        }

        private readonly Dictionary<Position, RectangleF> _positionsDict =
            new Dictionary<Position, RectangleF>();

        public PositionComponentAttributes(PositionComponent owner) : base(owner) { }

        /// <summary>
        /// Double-clicks inside the content box are marked handled with no further action; those
        /// outside are ignored.
        /// </summary>
        public override GH_ObjectResponse RespondToMouseDoubleClick(
            GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            if (ContentBox.Contains(e.CanvasLocation))
            {
                return GH_ObjectResponse.Handled;
            }
            return GH_ObjectResponse.Ignore;
        }

        protected override void Layout()
        {
            base.Layout();

            // Worked example: for a box 60 wide, (60 - 8) / 3 = 17 is capped to 16, so the buttons
            // are 16×16 and start at Left + (60 - 48) / 2 = Left + 6, and the box grows by 3*16 +
            // 3*4 = 60.
            const int margin = 4;
            const int buttonSize = 16;
            // The float bounds are converted to integer pixels before they are extended.
            var rectangle = GH_Convert.ToRectangle(Bounds);
            var buttonWidth = Math.Min((rectangle.Width - (2 * margin)) / 3, buttonSize);
            var buttonHeight = buttonWidth;
            var buttonX = rectangle.Left + ((rectangle.Width - (buttonWidth * 3)) / 2);
            // The grid starts one margin below the original bottom, measured before the height is
            // increased.
            var buttonY = rectangle.Bottom + margin;
            rectangle.Height += (3 * buttonHeight) + (3 * margin);
            Bounds = rectangle;

            // Rows follow the vertical flag and columns the horizontal one; the entries are
            // overwritten on each layout, so the dictionary always holds exactly nine rectangles.
            _positionsDict[Position.Left | Position.Top] =
                new Rectangle(buttonX, buttonY, buttonWidth, buttonHeight);
            _positionsDict[Position.Center | Position.Top] =
                new Rectangle(buttonX + buttonWidth, buttonY, buttonWidth, buttonHeight);
            _positionsDict[Position.Right | Position.Top] =
                new Rectangle(buttonX + (buttonWidth * 2), buttonY, buttonWidth, buttonHeight);
            _positionsDict[Position.Left | Position.Mid] =
                new Rectangle(buttonX, buttonY + buttonHeight, buttonWidth, buttonHeight);
            _positionsDict[Position.Center | Position.Mid] =
                new Rectangle(buttonX + buttonWidth, buttonY + buttonHeight, buttonWidth, buttonHeight);
            _positionsDict[Position.Right | Position.Mid] =
                new Rectangle(buttonX + (buttonWidth * 2), buttonY + buttonHeight, buttonWidth, buttonHeight);
            _positionsDict[Position.Left | Position.Bottom] =
                new Rectangle(buttonX, buttonY + (buttonHeight * 2), buttonWidth, buttonHeight);
            _positionsDict[Position.Center | Position.Bottom] =
                new Rectangle(buttonX + buttonWidth, buttonY + (buttonHeight * 2), buttonWidth, buttonHeight);
            _positionsDict[Position.Right | Position.Bottom] =
                new Rectangle(buttonX + (buttonWidth * 2), buttonY + (buttonHeight * 2), buttonWidth, buttonHeight);
        }

        protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)
        {
            base.Render(canvas, graphics, channel);
            // Visibility is recomputed on every render pass; when the view is zoomed too far out,
            // the buttons are neither drawn nor clickable.
            _positionControlVisible = GH_Canvas.ZoomFadeLow > 0;
            // Draws only in the Objects channel, after the body, so the buttons are painted once
            // per frame rather than once per channel.
            if (channel != GH_CanvasChannel.Objects || !_positionControlVisible) return;
            foreach (var kvPairs in _positionsDict)
            {
                // The comparison is exact equality, so only a value that names a single cell, such
                // as Right | Bottom, highlights a button.
                DrawCheckButton(graphics, kvPairs.Value, kvPairs.Key == CurrentPosition);
            }
        }

        public override GH_ObjectResponse RespondToMouseDown(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            // Only left clicks that land on a button are consumed; any other press goes on to the
            // base handler.
            if (_positionControlVisible && e.Button == MouseButtons.Left)
            {
                foreach (var kvPairs in _positionsDict)
                {
                    if (!kvPairs.Value.Contains(e.CanvasLocation)) continue;
                    CurrentPosition = kvPairs.Key;
                    return GH_ObjectResponse.Handled;
                }
            }
            return base.RespondToMouseDown(sender, e);
        }

        /// <summary>
        /// Paints in layers and shrinks the rectangle by one pixel per side after each: a soft dark
        /// halo, a dark border, then either a blue fill when checked or a light-to-dark bevel plus
        /// an inner fill when unchecked. RectangleF is a struct passed by value, so Inflate never
        /// changes the dictionary entry.
        /// </summary>
        private void DrawCheckButton(Graphics graphics, RectangleF rectangle, bool isChecked)
        {
            var path = new GraphicsPath();
            path.AddRectangle(rectangle);

            var halo = new PathGradientBrush(path)
            {
                CenterColor = Color.FromArgb(100, 35, 35, 35),
                SurroundColors = new[] { Color.FromArgb(0, 35, 35, 35) },
            };
            graphics.FillRectangle(halo, rectangle);

            var outerBorder = new LinearGradientBrush(rectangle,
                Color.FromArgb(255, 50, 50, 50), Color.FromArgb(255, 32, 32, 32),
                LinearGradientMode.Vertical);
            rectangle.Inflate(-1, -1);
            graphics.FillRectangle(outerBorder, rectangle);

            if (isChecked)
            {
                var highlightOuterBorder = new LinearGradientBrush(rectangle,
                    Color.FromArgb(255, 60, 110, 150), Color.FromArgb(255, 70, 130, 180),
                    LinearGradientMode.Vertical);
                rectangle.Inflate(-1, -1);
                graphics.FillRectangle(highlightOuterBorder, rectangle);
            }
            else
            {
                var outerBorderHighlight = new LinearGradientBrush(rectangle,
                    Color.FromArgb(255, 191, 191, 191), Color.FromArgb(255, 52, 52, 52),
                    LinearGradientMode.Vertical);
                rectangle.Inflate(-1, -1);
                graphics.FillRectangle(outerBorderHighlight, rectangle);

                var innerBorder = new LinearGradientBrush(rectangle,
                    Color.FromArgb(255, 76, 76, 76), Color.FromArgb(255, 52, 52, 52),
                    LinearGradientMode.Vertical);
                rectangle.Inflate(-1, -1);
                graphics.FillRectangle(innerBorder, rectangle);
            }
        }
    }
}
