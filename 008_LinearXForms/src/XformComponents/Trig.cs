/*
 * Describes a triangle by three angles and three edges and fills in the unknown ones, and draws a
 * component face that sketches a right triangle. Trig marks an unknown value with NaN, so each Is…
 * property is only a NaN test. SolveAll repeats the angle-sum, law-of-cosines and law-of-sines
 * steps until all six values are known or no step makes progress. Validate returns warnings and
 * also rewrites the angles it wraps. RightTriangleTrigAttributes sizes the component and paints
 * the triangle on the canvas, fading it out as the zoom goes down.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using System;
using System.Collections.Generic;

namespace XformComponents
{
    /// <summary>
    /// Angles Alpha, Beta and Gamma are in radians; EdgeA, EdgeB and EdgeC are the edges whose
    /// names share those letters, so EdgeA is paired with Alpha in both the cosine and the sine
    /// rule.
    /// </summary>
    public class Trig
    {
        /// <summary>
        /// These equal Math.PI, 2·Math.PI and Math.PI/2.
        /// </summary>
        private const double Pi = 3.141592653589793;
        private const double TwoPi = 6.283185307179586;
        private const double HalfPi = 1.5707963267948966;

        /// <summary>
        /// Every value starts as NaN, meaning unknown, so the solvers treat all six values as
        /// missing until they are set.
        /// </summary>
        public Trig()
        {
            Alpha = double.NaN;
            Beta = double.NaN;
            Gamma = double.NaN;

            EdgeA = double.NaN;
            EdgeB = double.NaN;
            EdgeC = double.NaN;
        }

        /// <summary>
        /// Pass double.NaN for any value that is not known; zero counts as a given value.
        /// </summary>
        public Trig(double alpha, double beta, double gamma, double edgeA, double edgeB, double edgeC)
        {
            Alpha = alpha;
            Beta = beta;
            Gamma = gamma;

            EdgeA = edgeA;
            EdgeB = edgeB;
            EdgeC = edgeC;
        }

        /// <summary>
        /// Collects warnings without throwing, and changes the object while doing so: each known
        /// angle is wrapped into the range 0 to 2π before it is checked.
        /// </summary>
        public string[] Validate()
        {
            var warnings = new List<string>();

            if (IsEdgeA && EdgeA == 0)
                warnings.Add("P边长被设置为零，这不是一个有效的三角形。");
            if (IsEdgeA && EdgeA < 0)
                warnings.Add("P边长是负值，这不是一个有效的三角形。");

            if (IsEdgeB && EdgeB == 0)
                warnings.Add("Q边长被设置为零，这不是一个有效的三角形。");
            if (IsEdgeB && EdgeB < 0)
                warnings.Add("Q边长是负值，这不是一个有效的三角形。");

            if (IsEdgeC && EdgeC == 0)
                warnings.Add("R边长被设置为零，这不是一个有效的三角形。");
            if (IsEdgeC && EdgeC < 0)
                warnings.Add("R边长是负值，这不是一个有效的三角形。");

            // Runs only when all three edges are known, and flags only strictly larger sums, so a
            // flat set such as 1, 2, 3, where one edge equals the sum of the others, gives no
            // warning here.
            if (EdgesKnown)
            {
                if (EdgeA > EdgeB + EdgeC)
                    warnings.Add("P边长大于Q和R的和，这不是一个有效的三角形。");
                if (EdgeB > EdgeA + EdgeC)
                    warnings.Add("Q边长大于P和R的和，这不是一个有效的三角形。");
                if (EdgeC > EdgeA + EdgeB)
                    warnings.Add("R边长大于P和Q的和，这不是一个有效的三角形。");
            }

            // Shifts by whole turns, so −π/2 becomes 3π/2 and −7 is raised by 2π twice; this must
            // come before the zero and sum tests below, which read the wrapped values.
            if (IsAlpha)
            {
                while (Alpha < 0)
                    Alpha += TwoPi;
                while (Alpha > TwoPi)
                    Alpha -= TwoPi;
            }
            if (IsBeta)
            {
                while (Beta < 0)
                    Beta += TwoPi;
                while (Beta > TwoPi)
                    Beta -= TwoPi;
            }
            if (IsGamma)
            {
                while (Gamma < 0)
                    Gamma += TwoPi;
                while (Gamma >= TwoPi)
                    Gamma -= TwoPi;
            }

            if (IsAlpha && Alpha == 0)
                warnings.Add("α的弧度被设置为零，这不是一个有效的三角形。");
            if (IsBeta && Beta == 0)
                warnings.Add("β的弧度被设置为零，这不是一个有效的三角形。");
            if (IsGamma && Gamma == 0)
                warnings.Add("γ的弧度被设置为零，这不是一个有效的三角形。。");

            // With all three angles known, their sum must equal π within 1e-12; with only some
            // known, each known pair must not add up to more than π.
            if (AnglesKnown)
            {
                if (Math.Abs(Pi - (Alpha + Beta + Gamma)) > 1e-12)
                    warnings.Add("α、β和γ的弧度和小于Pi，这不是一个有效的三角形。");
            }
            else
            {
                if (IsAlpha && IsBeta && (Alpha + Beta > Pi))
                    warnings.Add("α和β的弧度和大于Pi，这不是一个有效的三角形。");
                if (IsAlpha && IsGamma && (Alpha + Gamma > Pi))
                    warnings.Add("α和γ的弧度和大于Pi，这不是一个有效的三角形。");
                if (IsBeta && IsGamma && (Beta + Gamma > Pi))
                    warnings.Add("β和γ的弧度和大于Pi，这不是一个有效的三角形。");
            }
            return warnings.ToArray();
        }

        /// <summary>
        /// Static form of SolveAll for callers that keep plain doubles: inputs that are NaN count
        /// as unknown, and solved values are written back through the refs. Values that stay
        /// unsolved come back as NaN, and an exception from SolveAll passes through.
        /// </summary>
        public static void SolveTriangle(ref double alpha, ref double beta, ref double gamma, ref double edgeA, ref double edgeB,
            ref double edgeC)
        {
            var solver = new Trig {Alpha = alpha, Beta = beta, Gamma = gamma, EdgeA = edgeA, EdgeB = edgeB, EdgeC = edgeC};
            solver.SolveAll();

            alpha = solver.Alpha;
            beta = solver.Beta;
            gamma = solver.Gamma;

            edgeA = solver.EdgeA;
            edgeB = solver.EdgeB;
            edgeC = solver.EdgeC;
        }

        public double Alpha { get; set; }

        public double Beta { get; set; }

        public double Gamma { get; set; }

        public double EdgeA { get; set; }

        public double EdgeB { get; set; }

        public double EdgeC { get; set; }

        /// <summary>
        /// A value counts as known whenever it is not NaN, so infinities and negative numbers count
        /// as known.
        /// </summary>
        public bool IsAlpha
        {
            get { return !double.IsNaN(Alpha); }
        }

        public bool IsBeta
        {
            get { return !double.IsNaN(Beta); }
        }

        public bool IsGamma
        {
            get { return !double.IsNaN(Gamma); }
        }

        public bool IsEdgeA
        {
            get { return !double.IsNaN(EdgeA); }
        }

        public bool IsEdgeB
        {
            get { return !double.IsNaN(EdgeB); }
        }

        public bool IsEdgeC
        {
            get { return !double.IsNaN(EdgeC); }
        }

        /// <summary>
        /// True only when Alpha is within 1e-64 of π/2.
        /// </summary>
        public bool IsAlphaRight
        {
            get
            {
                if (double.IsNaN(Alpha))
                    return false;

                return (Math.Abs(Alpha - HalfPi) < 1e-64);
            }
        }

        public bool IsBetaRight
        {
            get
            {
                if (double.IsNaN(Beta))
                    return false;

                return (Math.Abs(Beta - HalfPi) < 1e-64);
            }
        }

        public bool IsGammaRight
        {
            get
            {
                if (double.IsNaN(Gamma))
                    return false;

                return (Math.Abs(Gamma - HalfPi) < 1e-64);
            }
        }

        /// <summary>
        /// SolveAll stops on this condition and returns it.
        /// </summary>
        public bool EverythingKnown
        {
            get { return AnglesKnown && EdgesKnown; }
        }

        public bool AnglesKnown
        {
            get { return IsAlpha && IsBeta && IsGamma; }
        }

        public bool EdgesKnown
        {
            get { return IsEdgeA && IsEdgeB && IsEdgeC; }
        }

        /// <summary>
        /// Returns true only if all six values end up known; it can throw InvalidOperationException
        /// when three given edges do not fit a triangle.
        /// </summary>
        public bool SolveAll()
        {
            // Each pass tries one step at a time in a fixed order: angle sum, angles from edges,
            // cosine rule, then sine rule. A step that makes progress restarts the loop, so the
            // cheaper angle steps are retried first. There are at most nine passes.
            for (var pass = 0; pass < 9 && !EverythingKnown; pass++)
            {
                if (!AnglesKnown)
                {
                    if (SolveAnglesFromAngles())
                        continue;
                    if (SolveAnglesFromEdges())
                        continue;
                }

                if (!EdgesKnown)
                {
                    if (SolveEdgesFromCosineRule())
                        continue;
                    if (SolveEdgesFromSineRule())
                        continue;
                }
                // No step made progress, so stop with some values still NaN.
                break;
            }

            return EverythingKnown;
        }

        /// <summary>
        /// Works only when exactly two angles are known; for example, Beta = π/3 and Gamma = π/6
        /// give Alpha = π/2.
        /// </summary>
        private bool SolveAnglesFromAngles()
        {
            if (!IsAlpha && IsBeta && IsGamma)
            {
                Alpha = Pi - (Beta + Gamma);
                return true;
            }
            if (IsAlpha && !IsBeta && IsGamma)
            {
                Beta = Pi - (Alpha + Gamma);
                return true;
            }
            if (IsAlpha && IsBeta && !IsGamma)
            {
                Gamma = Pi - (Alpha + Beta);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Needs all three edges and fills every missing angle by the law of cosines.
        /// </summary>
        private bool SolveAnglesFromEdges()
        {
            if (!EdgesKnown)
                return false;

            bool progress = false;

            if (!IsAlpha)
            {
                // For edges 3, 4, 5: cosAlpha = (16 + 25 − 9) / 40 = 0.8, so Alpha ≈ 0.6435. The
                // same formula for Gamma gives (9 + 16 − 25) / 24 = 0, so Gamma = π/2.
                double cosAlpha = (EdgeB * EdgeB + EdgeC * EdgeC - EdgeA * EdgeA) / (2 * EdgeB * EdgeC);
                // A cosine outside [−1, 1] means the edges cannot close into a triangle; this
                // throws instead of letting Acos return NaN.
                if (cosAlpha < -1 || cosAlpha > 1)
                    throw new InvalidOperationException("此边长无法表示有效的三角形");

                Alpha = Math.Acos(cosAlpha);
                progress = true;
            }

            if (!IsBeta)
            {
                double cosBeta = (EdgeA * EdgeA + EdgeC * EdgeC - EdgeB * EdgeB) / (2 * EdgeA * EdgeC);
                if (cosBeta < -1 || cosBeta > 1)
                    throw new InvalidOperationException("此边长无法表示有效的三角形");

                Beta = Math.Acos(cosBeta);
                progress = true;
            }

            if (!IsGamma)
            {
                double cosGamma = (EdgeA * EdgeA + EdgeB * EdgeB - EdgeC * EdgeC) / (2 * EdgeA * EdgeB);
                if (cosGamma < -1 || cosGamma > 1)
                    throw new InvalidOperationException("此边长无法表示有效的三角形");

                Gamma = Math.Acos(cosGamma);
                progress = true;
            }

            return progress;
        }

        /// <summary>
        /// Takes sin(angle)/edge from the first known pair, trying Alpha/EdgeA first, then
        /// Beta/EdgeB, then Gamma/EdgeC. It then uses that ratio to fill the missing partner of
        /// every half-known pair.
        /// </summary>
        private bool SolveEdgesFromSineRule()
        {
            double sineThetaOverA;
            if (IsAlpha && IsEdgeA)
                sineThetaOverA = Math.Sin(Alpha) / EdgeA;
            else if (IsBeta && IsEdgeB)
                sineThetaOverA = Math.Sin(Beta) / EdgeB;
            else if (IsGamma && IsEdgeC)
                sineThetaOverA = Math.Sin(Gamma) / EdgeC;
            else
                return false;

            // The ratio is zero when the known angle is 0 or π, and the steps below divide by it.
            if (sineThetaOverA == 0) // Division by zero is not allowed!
                return false;

            bool progress = false;

            // Each pair is filled in one direction only: a known angle gives its edge, or a known
            // edge gives its angle through Asin. A pair with both values unknown stays unknown.
            if (!IsEdgeA && IsAlpha)
            {
                EdgeA = Math.Sin(Alpha) / sineThetaOverA;
                progress = true;
            }
            else if (IsEdgeA && !IsAlpha)
            {
                // Example: with Alpha = π/2 and EdgeA = 5 the ratio is 0.2, so a known Beta of
                // 0.6435 gives EdgeB = 0.6 / 0.2 = 3 in the step below.
                Alpha = Math.Asin(EdgeA*sineThetaOverA);
                progress = true;
            }

            if (!IsEdgeB && IsBeta)
            {
                EdgeB = Math.Sin(Beta) / sineThetaOverA;
                progress = true;
            }
            else if (IsEdgeB && !IsBeta)
            {
                Beta = Math.Asin(EdgeB * sineThetaOverA);
                progress = true;
            }

            if (!IsEdgeC && IsGamma)
            {
                EdgeC = Math.Sin(Gamma) / sineThetaOverA;
                progress = true;
            }
            else if (IsEdgeC && !IsGamma)
            {
                Gamma = Math.Asin(EdgeC * sineThetaOverA);
                progress = true;
            }

            return progress;
        }

        /// <summary>
        /// Fills an edge only when the other two edges and the angle opposite it are known.
        /// </summary>
        private bool SolveEdgesFromCosineRule()
        {
            bool progress = false;

            if (!IsEdgeA && IsEdgeB && IsEdgeC && IsAlpha)
            {
                // With EdgeB = 3, EdgeC = 4 and Alpha = π/2 the cosine term is zero, so EdgeA =
                // √(9 + 16) = 5.
                EdgeA = Math.Sqrt(EdgeB*EdgeB + EdgeC*EdgeC - 2*EdgeB*EdgeC*Math.Cos(Alpha));
                progress = true;
            }
            if (!IsEdgeB && IsEdgeA && IsEdgeC && IsBeta)
            {
                EdgeB = Math.Sqrt(EdgeA*EdgeA + EdgeC*EdgeC - 2*EdgeA*EdgeC*Math.Cos(Beta));
                progress = true;
            }
            if (!IsEdgeC && IsEdgeA && IsEdgeB && IsGamma)
            {
                EdgeC = Math.Sqrt(EdgeA*EdgeA + EdgeB*EdgeB - 2*EdgeA*EdgeB*Math.Cos(Gamma));
                progress = true;
            }

            return progress;
        }
    }

    /// <summary>
    /// Gives the owning component a fixed 125 × 100 picture area between its input and output
    /// parameters.
    /// </summary>
    public class RightTriangleTrigAttributes : GH_ComponentAttributes
    {
        public RightTriangleTrigAttributes(RightTriangleTrig owner)
            : base(owner)
        {
        }

        protected override void Layout()
        {
            // Rounds the pivot to whole pixels so the drawing below lines up with the pixel grid.
            Pivot = GH_Convert.ToPoint(Pivot);
            m_innerBounds = new System.Drawing.RectangleF(Pivot.X, Pivot.Y, 125, 100);

            // Parameters are laid out around the fixed inner box, and the total bounds come from
            // all three.
            LayoutInputParams(Owner, m_innerBounds);
            LayoutOutputParams(Owner, m_innerBounds);
            Bounds = LayoutBounds(Owner, m_innerBounds);
        }

        protected override void Render(Grasshopper.GUI.Canvas.GH_Canvas canvas, System.Drawing.Graphics graphics, Grasshopper.GUI.Canvas.GH_CanvasChannel channel)
        {
            // Only the Objects channel is custom; every other channel, such as wires, is drawn by
            // the base class.
            if (channel != Grasshopper.GUI.Canvas.GH_CanvasChannel.Objects)
            {
                base.Render(canvas, graphics, channel);
                return;
            }

            RenderComponentCapsule(canvas, graphics, true, false, false, true, true, true);

            var rectangle = GH_Convert.ToRectangle(m_innerBounds);
            graphics.FillRectangle(System.Drawing.Brushes.White, rectangle);

            // The triangle is drawn only while ZoomFadeLow is above zero; the white overlay
            // further down fades it as the zoom goes down.
            if (Grasshopper.GUI.Canvas.GH_Canvas.ZoomFadeLow > 0)
            {
                var grow = rectangle;
                // Shrinking by 10 px on each side leaves a 105 × 80 area. The triangle uses its
                // bottom-left corner (A), bottom-right corner (B, where the right angle is) and
                // top-right corner (C).
                grow.Inflate(-10, -10);

                var ptA = new System.Drawing.Point(grow.Left, grow.Bottom);
                var ptB = new System.Drawing.Point(grow.Right, grow.Bottom);
                var ptC = new System.Drawing.Point(grow.Right, grow.Top);

                // Each label sits at the midpoint of one edge: P on the bottom edge AB, Q on the
                // vertical edge BC and R on the hypotenuse AC. The offsets then push P and Q off
                // the lines.
                var txtA = new System.Drawing.Point((ptA.X + ptB.X)/2, (ptA.Y + ptB.Y)/2);
                var txtB = new System.Drawing.Point((ptB.X + ptC.X)/2, (ptB.Y + ptC.Y)/2);
                var txtC = new System.Drawing.Point((ptA.X + ptC.X)/2, (ptA.Y + ptC.Y)/2);

                txtA.Offset(16, 1);
                txtB.Offset(0, 10);

                const int dot = 14;
                // Each 14-pixel dot is centred on its label by the half-size shift below, and the
                // white letter is drawn on top of it.
                var dotA = new System.Drawing.Rectangle(txtA, new System.Drawing.Size(dot, dot));
                var dotB = new System.Drawing.Rectangle(txtB, new System.Drawing.Size(dot, dot));
                var dotC = new System.Drawing.Rectangle(txtC, new System.Drawing.Size(dot, dot));

                dotA.Offset(-dot/2, -dot/2);
                dotB.Offset(-dot/2, -dot/2);
                dotC.Offset(-dot/2, -dot/2);

                var arcA = new System.Drawing.Point(ptA.X + 26, ptA.Y - 8);
                var arcB = new System.Drawing.Point(ptC.X - 10, ptC.Y + 24);

                // A 2-pixel square inflated by 20 (or 18) becomes a 42 (or 38) pixel box centred
                // on the corner, which the angle arcs are drawn in.
                var arcAc = new System.Drawing.Rectangle(ptA.X - 1, ptA.Y - 1, 2, 2);
                var arcBc = new System.Drawing.Rectangle(ptC.X - 1, ptC.Y - 1, 2, 2);

                arcAc.Inflate(20, 20);
                arcBc.Inflate(18, 18);

                var pen = new System.Drawing.Pen(System.Drawing.Color.Black, 3);
                pen.LineJoin = System.Drawing.Drawing2D.LineJoin.Round;

                graphics.DrawPolygon(pen, new[] {ptA, ptB, ptC, ptA});
                pen.Dispose();

                // GDI+ measures arc angles clockwise from the +x axis. The arc at A sweeps 37°
                // from 323° to 360°, inside the angle at A. The arc at C sweeps 53° from 90°
                // downward, inside the angle at C; together they make 90°.
                graphics.DrawArc(System.Drawing.Pens.Black, arcAc, 323, 37);
                graphics.DrawArc(System.Drawing.Pens.Black, arcBc, 90, 53);
                // Two 8-pixel strokes form the square mark of the right angle at B.
                graphics.DrawLine(System.Drawing.Pens.Black, ptB.X - 8, ptB.Y,     ptB.X - 8, ptB.Y - 8);
                graphics.DrawLine(System.Drawing.Pens.Black, ptB.X - 8, ptB.Y - 8, ptB.X,     ptB.Y - 8);

                graphics.FillEllipse(System.Drawing.Brushes.Black, dotA);
                graphics.FillEllipse(System.Drawing.Brushes.Black, dotB);
                graphics.FillEllipse(System.Drawing.Brushes.Black, dotC);

                // At exactly 100 % zoom the text points are moved down one pixel.
                if (canvas.Viewport.Zoom == 1f)
                {
                    txtA.Offset(0, 1);
                    txtB.Offset(0, 1);
                    txtC.Offset(0, 1);

                    arcA.Offset(0, 1);
                    arcB.Offset(0, 1);
                }

                Grasshopper.GUI.GH_GraphicsUtil.RenderCenteredText(graphics, "P", Grasshopper.Kernel.GH_FontServer.ConsoleAdjusted, System.Drawing.Color.White, txtA);
                Grasshopper.GUI.GH_GraphicsUtil.RenderCenteredText(graphics, "Q", Grasshopper.Kernel.GH_FontServer.ConsoleAdjusted, System.Drawing.Color.White, txtB);
                Grasshopper.GUI.GH_GraphicsUtil.RenderCenteredText(graphics, "R", Grasshopper.Kernel.GH_FontServer.ConsoleAdjusted, System.Drawing.Color.White, txtC);

                Grasshopper.GUI.GH_GraphicsUtil.RenderCenteredText(graphics, "α", Grasshopper.Kernel.GH_FontServer.ConsoleAdjusted, System.Drawing.Color.Black, arcA);
                Grasshopper.GUI.GH_GraphicsUtil.RenderCenteredText(graphics, "β", Grasshopper.Kernel.GH_FontServer.ConsoleAdjusted, System.Drawing.Color.Black, arcB);

                Grasshopper.GUI.GH_GraphicsUtil.ShadowRectangle(graphics, rectangle, 10, 50);
            }

            // Paints white over the picture with opacity 255 − ZoomFadeLow, so the sketch fades
            // out together with the rest of the canvas as the zoom goes down.
            if (Grasshopper.GUI.Canvas.GH_Canvas.ZoomFadeLow < 255)
            {
                var fader = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255 - Grasshopper.GUI.Canvas.GH_Canvas.ZoomFadeLow, System.Drawing.Color.White));
                graphics.FillRectangle(fader, rectangle);
                fader.Dispose();
            }

            graphics.DrawRectangle(System.Drawing.Pens.Black, rectangle);
        }
    }
}
