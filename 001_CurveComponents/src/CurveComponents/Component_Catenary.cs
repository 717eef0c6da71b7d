/*
 * Hangs a chain of a given length between points A and B under a gravity direction and outputs it
 * as a polyline. SolveInstance returns a straight line when the points are farther apart than the
 * length. Otherwise SolveCatenary moves the points into a solving frame with A at the origin,
 * gravity along -Z and B in the XZ plane. It solves the catenary there with a Newton iteration,
 * samples it and maps the samples back. When the span is vertical or a step fails, SimpleChain
 * supplies a two- or three-point polyline instead.
 */
using System;
using System.Linq;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Undo.Actions;
using Rhino.Collections;

namespace CurveComponents
{
    public class Component_Catenary : GH_Component, IGH_InitCodeAware
    {
        public Component_Catenary()
          : base("悬链线", "Cat",
              "于两点间创建悬链",
              "曲线", "Spline")
        { }
        
        /// <summary>
        /// The init code string goes to input index 2, the chain length.
        /// </summary>
        void IGH_InitCodeAware.SetInitCode(string code)
        {
            this.AssignInitCodeToInputParameter(2, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点A", "A", "悬链线的起点", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "悬链线的终点", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "悬链长度(应大于距离|AB|)", GH_ParamAccess.item);
            pManager.AddVectorParameter("重力", "G", "重力方向", GH_ParamAccess.item, -Vector3d.ZAxis);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("悬链线", "C", "悬链", GH_ParamAccess.item);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{275671D4-3E87-40bd-8AFF-8E6A5FDBB892}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.Catenary_24x24; }
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d A = Point3d.Unset;
            Point3d B = Point3d.Unset;
            double length = double.NaN;
            Vector3d G = Vector3d.Unset;

            if (!DA.GetData(0, ref A)) return;
            if (!DA.GetData(1, ref B)) return;
            if (!DA.GetData(2, ref length)) return;
            if (!DA.GetData(3, ref G)) return;

            if (!A.IsValid) return;
            if (!B.IsValid) return;
            if (!Rhino.RhinoMath.IsValidDouble(length)) return;
            if (!G.IsValid) return;

            // SqrtEpsilon allows for rounding. With |AB| = 10, a length of 9.99 gives the taut
            // line, while a length of exactly 10 goes on to the solver.
            if (A.DistanceTo(B) > length + Rhino.RhinoMath.SqrtEpsilon)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "链是紧绷的");
                DA.SetData(0, new LineCurve(A, B));
                return;
            }

            // A null result means the catenary could not be found; SimpleChain is then used with
            // the same inputs, after a warning.
            Polyline P = SolveCatenary(A, B, G, length);
            if (P == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "由于未知原因，链计算失败。");
                P = SimpleChain(A, B, G, length);
            }

            DA.SetData(0, P);
        }

        private Polyline SolveCatenary(Point3d A, Point3d B, Vector3d G, double length)
        {
            // The untransformed points are kept for the swapped recursive call and for the
            // orientation check at the end.
            Point3d A1 = A;
            Point3d B1 = B;
            //Define two temp points to use later.
            //使用后续定义的两个临时点。

            Transform Move2Origin = Transform.Translation(-A.X, -A.Y, -A.Z);
            // With A already moved to the origin, this rotation turns G onto -Z, so heights in the
            // solving frame are measured against gravity; the product applies the translation
            // first.
            Transform RotateGravity = Transform.Rotation(G, -Vector3d.ZAxis, Point3d.Origin);
            Transform T = RotateGravity * Move2Origin;
            A.Transform(T);
            B.Transform(T);
            //使A到达原点，并且重力方向与-Z重合
            //使用转化矩阵将A,B变换为横纵坐标形式

            if (B.X < 0)
            {
                // This usually happens when connected direction is the wrong way round.
                //当相连的方向错误时通常这种方式会发生。
                if (GH_Document.IsEscapeKeyDown()) return null;
                // Swaps the endpoints so that B lies at positive X. The original untransformed
                // points are passed, so the recursion starts over from scratch; its result runs
                // from B to A and is reversed.
                Polyline swapped = SolveCatenary(B1, A1, G, length);
                if (swapped != null) swapped.Reverse();
                return swapped;
            }

            //Rotate around Gravity until A and B have the same Y.
            Vector3d AB = new Vector3d(B.X - A.X, B.Y - A.Y, 0);
            //Rotate around Z to make AB lie flat.
            Transform Flatten = Transform.Rotation(AB, Vector3d.XAxis, Point3d.Origin);

            //Avoid deep roundoff errors by scaling everything up.
            Transform Scale = Transform.Identity;
            // Spans shorter than 10 units (a zero span is left for the vertical test below) are
            // scaled up to 10, and the length is scaled with them.
            // For example, AB = 2 gives s = 5, so a length of 3 becomes 15.
            if (AB.Length < 10 && AB.Length > 0)
            {
                double s = 10 / AB.Length;
                // Scaling about the origin leaves A, which sits at the origin, in place.
                Scale = Transform.Scale(Point3d.Origin, s);
                length *= s;
            }

            // Because A is at the origin, AB is B's horizontal offset. Flatten turns it about Z
            // onto +X, leaving B with zero Y and gravity still along -Z.
            T = Scale * Flatten;
            A.Transform(T);
            B.Transform(T);

            // All applies the translation, the gravity rotation, the flattening and the scaling,
            // in that order. Its inverse takes solved points back to world coordinates, undoing
            // the scale too.
            Transform All = T * RotateGravity * Move2Origin;
            Transform AllInverted = Transform.Identity;
            if (!All.TryGetInverse(out AllInverted))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "转换为悬链线的解算坐标失败");
                return null;
            }

            // With no horizontal separation, the derivative used by the Newton solver is zero, so
            // the chain is built by SimpleChain in the solving frame instead.
            if (Math.Abs(A.X - B.X) < 1.0e-2 * Grasshopper.Kernel.GH_Component.DocumentTolerance())
            {
                // RotateGravity * G points along -Z in the solving frame, so SimpleChain hangs its
                // middle point straight down there.
                Polyline p = SimpleChain(A, B, RotateGravity * G, length);
                p.Transform(AllInverted);
                return p;
            }

            // Fifty sample points give 49 straight segments; the Math.Min call keeps the count at
            // no more than 100.
            int Nsegments = 50; // most people won't zoom in very far.
            Nsegments = Math.Min(Nsegments, 100);
            try
            {
                // X and Z serve as the planar coordinates, since both points lie in the XZ plane
                // after flattening; the Newton tolerance is a tenth of the document tolerance.
                var C = Catenary(A.X, A.Z, B.X, B.Z, length, 1.0e-1 * GH_Component.DocumentTolerance());
                if (C == null)
                {
                    Polyline P = SimpleChain(A, B, RotateGravity * G, length);
                    P.Transform(AllInverted);
                    return P;
                }

                Point3d[] points = new Point3d[Nsegments];
                // For example, B.X = 10 gives dx = 10/49. x is accumulated, so the last sample
                // lands on B.X up to rounding, and every point takes A's Y.
                double dx = (B.X - A.X) / (Nsegments - 1);
                double x = A.X;
                for (int i = 0; i < Nsegments; i++)
                {
                    points[i] = new Point3d(x, A.Y, C(x));
                    x += dx;
                }

                Polyline poly = new Polyline(points);
                poly.Transform(AllInverted);

                // The polyline is reversed if it starts nearer B than A, so the output runs from A
                // to B.
                if (poly[0].DistanceTo(A1) > poly[0].DistanceTo(B1)) poly.Reverse();

                return poly;
            }
            catch (Exception ex)
            {
                // Returning null after the message sends the caller to its SimpleChain fallback.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message);
                return null;
            }
        }

        private Polyline SimpleChain(Point3d A, Point3d B, Vector3d G, double length)
        {
            // A taut or weightless chain is a straight two-point polyline.
            if (G.IsZero || A.DistanceTo(B) >= length)
            {
                // Link is under tension, or gravity is zero.
                // Return a simple line between A and B.
                return new Polyline(2) { A, B };
            }

            ////////
            // Do a simple binary search to detect the intermediate point.
            ////////

            G.Unitize();
            // Bisects the distance mid by which the middle point C hangs below the midpoint of AB
            // along unit G, until legs A-C and C-B add up to length. For A = (0,0,0), B =
            // (10,0,0), G = -Z and length 12, each leg must be 6, so C converges to about 3.317
            // below (5,0,0).
            double low = 0, high = length, mid = 0.5 * (low + high);
            Point3d center = 0.5 * (A + B);
            Point3d C = center + mid * G;

            while (true)
            {
                if (high - low < 1e-12) break;

                double error = A.DistanceTo(C) + B.DistanceTo(C);
                double delta = error - length;

                if (Math.Abs(delta) < 1e-12) break;

                // Legs that are too short mean C must hang lower, so the lower bound moves up.
                if (delta < 0)
                    low = mid;
                else
                    high = mid;

                mid = 0.5 * (low + high);
                C = center + mid * G;
            }

            return new Polyline(3) { A, C, B };
        }


        #region Catenary calculations

        /// <summary>
        /// The signature shared by the equation, its derivative and the returned height function.
        /// </summary>
        private delegate double CatenaryDelegate(double x);

        /// <summary>
        /// 设置悬链解算环境
        /// </summary>
        /// <param name="P1x">起点横坐标</param>
        /// <param name="P1y">起点纵坐标</param>
        /// <param name="P2x">终点横坐标</param>
        /// <param name="P2y">终点纵坐标</param>
        /// <param name="L">悬链线长度</param>
        /// <param name="tol">误差限</param>
        private CatenaryDelegate Catenary(double P1x, double P1y, double P2x, double P2y, double L, double tol)
        {
            // Returns the height of the catenary through both points as a function of horizontal
            // position, or null when the Newton solve fails.
            double dx = P2x - P1x;
            double dy = P2y - P1y;

            // f(a) compares 2a sinh(dx/2a), the arc length of a catenary with parameter a over
            // span dx, with sqrt(L^2 - dy^2). The arc length must equal that value when the ends
            // differ in height by dy, so the root of f is the parameter sought.
            CatenaryDelegate f = delegate(double a0)
            {
                return 2 * a0 * Math.Sinh(dx / (2 * a0)) - Math.Sqrt(L * L - dy * dy);
            };

            // d is the derivative of f with respect to a, which the Newton steps in SolveNum need.
            CatenaryDelegate d = delegate(double a0)
            {
                return 2 * Math.Sinh(dx / (2 * a0)) - ((dx * Math.Cosh(dx / (2 * a0))) / (a0));
            };
            /* 
             * solve the equation 
             * f(a) = 2*a*Sinh[ (p2-p1)/(2*a) ] - Sqrt(L^2 - (Y2 - Y1)^2) = 0
             */

            int numI;
            double errorMargin;

            // Starting guess taken from the span: for dx = 10 and dy = 5 it is 1 + 0.1 = 1.1.
            double x0 = (Math.Abs(dx) / 10) + (Math.Abs(dy) / 50);
            double roughA = SolveNum(f, d, x0, tol, 100, out numI, out errorMargin);
            if (Double.IsNaN(roughA))
                return null;

            // find xOffset
            double xoff = (roughA * Math.Log((L + dy) / (L - dy)) - dx) / 2.0;

            // xoff shifts the catenary so that, with the parameter found, both end heights are
            // matched; xOffset folds in P1x so the function takes world X values.
            double xOffset = xoff - P1x;
            // yRes makes the curve equal P1y exactly at x = P1x, where the cosh argument is xoff /
            // roughA and the two terms cancel.
            double yRes = P1y - roughA * Math.Cosh(xoff / roughA);
            CatenaryDelegate cat = delegate(double x)
            {
                return roughA * Math.Cosh((x + xOffset) / roughA) + yRes;
            };

            return cat;
        }

        /// <summary>
        /// Newton's method: each step subtracts f/df from the current estimate until two successive
        /// estimates differ by no more than maxError. It returns NaN when an estimate is infinite
        /// or NaN, or when the step count exceeds maxIterations.
        /// </summary>
        private double SolveNum(
            CatenaryDelegate f,
            CatenaryDelegate df,
            double x0, double maxError, int maxIterations,
            out int iterations, out double errorMargin
            )
        {
            iterations = 0;
            errorMargin = Double.NaN;

            // One step is taken before the loop, so the loop has two estimates to compare.
            double x1 = x0 - (f(x0) / df(x0));
            double x2 = x0;

            while (Math.Abs(x1 - x2) > maxError)
            {
                if (iterations > maxIterations) return Double.NaN; // silent faiure
                x2 = x1;
                x1 = x1 - (f(x1) / df(x1));
                if (Double.IsInfinity(x1)|| Double.IsNaN(x1)) return Double.NaN;
                iterations++;
            }

            // errorMargin is the size of the last step.
            errorMargin = Math.Abs(x1 - x2);
            return x1;
        }

        #endregion
    }
}
