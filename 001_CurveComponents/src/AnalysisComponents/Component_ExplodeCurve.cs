/*
 * Breaks a curve into segments and lists the segment end points as vertices. SolveInstance hands
 * the curve to CurveSegments, which appends to a shared list according to the curve's kind.
 * Polycurves are exploded, and their pieces are processed again in recursive mode. Polylines
 * become individual lines or one polyline, lines and arcs are copied unchanged, and any other
 * curve is converted to NURBS and cut at its tangent breaks. The vertices are the first segment's
 * start followed by each segment's end, so n segments give n+1 vertices.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
    public class Component_ExplodeCurve : GH_Component
    {
        public Component_ExplodeCurve()
            : base("炸开", "Explode", "将曲线炸开成更小的分段", "曲线", "Util")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要炸开的曲线", GH_ParamAccess.item);
            // R defaults to true, so pieces are split all the way down unless the input turns this
            // off.
            pManager.AddBooleanParameter("递归", "R", "递归分解，直到全部分段都是基本的", GH_ParamAccess.item, true);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("分段", "S", "构成基准曲线的已炸开分段", GH_ParamAccess.list);
            pManager.AddPointParameter("顶点", "V", "已炸开分段的顶点", GH_ParamAccess.list);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            #region input
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) { return; }

            bool recursive = false;
            if (!DA.GetData(1, ref recursive)) { return; }
            #endregion

            #region calc
            List<Curve> segs = new List<Curve>();
            List<Point3d> pts = new List<Point3d>();

            // The return value is ignored; if nothing is added, both outputs are empty lists.
            CurveSegments(segs, crv, recursive);

            // Example: three segments give the start of segment 0 plus the ends of segments 0, 1
            // and 2, which makes four points. For a closed curve the last vertex repeats the
            // first.
            if (segs.Count > 0)
            {
                pts.Add(segs[0].PointAtStart);
            }
            for (int i = 0; i < segs.Count; i++)
            {
                pts.Add(segs[i].PointAtEnd);
            }
            #endregion

            #region output
            DA.SetDataList(0, segs);
            DA.SetDataList(1, pts);
            #endregion
        } 

        /// <summary>
        /// 辅助方法，递归拆分一个曲线
        /// </summary>
        /// <param name="L">IN/OUT - 存储返回曲线分段的列表</param>
        /// <param name="crv">用于分解的曲线</param>
        /// <param name="recursive">true=递归，由曲线分解决定可能出现的最大深度；false=从外部区域开始拆分</param>
        /// <returns>发生分解 - true=是，false=否</returns>
        protected bool CurveSegments(List<Curve> L, Curve crv, bool recursive)
        {
            // A null curve adds nothing and reports no decomposition.
            if (crv == null) { return false; }

            //循环的会以曲线为目标，能够更有可读性
            PolyCurve pCrv = crv as PolyCurve;
            if (pCrv != null)
            {
                // RemoveNesting flattens polycurves nested inside this one, so Explode yields
                // their members directly and the recursion only has to handle the other kinds.
                if (recursive) { pCrv.RemoveNesting(); }

                Curve[] segs = pCrv.Explode();
                if (segs == null) { return false; }
                if (segs.Length == 0) { return false; }

                if (recursive)
                {
                    // Each piece goes back through this method, so a polyline piece becomes lines
                    // and a kinked spline piece is cut.
                    foreach (Curve seg in segs)
                    {
                        CurveSegments(L, seg, recursive);
                    }
                }
                else
                {
                    foreach (Curve seg in segs)
                    {
                        // In non-recursive mode each piece is added once, as a shallow duplicate,
                        // without further splitting.
                        L.Add(seg.DuplicateShallow() as Curve);
                    }
                }
                return true;
            }

            PolylineCurve plCrv = crv as PolylineCurve;
            if (plCrv != null)
            {
                if (recursive)
                {
                    // A polyline of n points yields n-1 lines; for example, 4 points give 3 lines.
                    // A single-point polyline adds nothing but still returns true.
                    for (int i = 0; i < plCrv.PointCount - 1; i++)
                    {
                        L.Add(new LineCurve(plCrv.Point(i), plCrv.Point(i + 1)));
                    }
                }
                else
                {
                    L.Add((plCrv as Curve).DuplicateCurve());
                }
                return true;
            }

            Polyline c_pl;
            // This branch catches curves that are not PolylineCurve but can be read as a polyline,
            // and it runs before the line and arc checks.
            if (crv.TryGetPolyline(out c_pl))
            {
                if (recursive)
                {
                    for (int i = 0; i < c_pl.Count - 1; i++)
                    {
                        L.Add(new LineCurve(c_pl[i], c_pl[i + 1]));
                    }
                }
                else
                {
                    // In non-recursive mode the polyline is kept whole as one PolylineCurve.
                    L.Add(new PolylineCurve(c_pl));
                }
                return true;
            }

            LineCurve lineCrv = crv as LineCurve;
            if (lineCrv != null)
            {
                L.Add((lineCrv as Curve).DuplicateCurve());
                return true;
            }

            ArcCurve arcCrv = crv as ArcCurve;
            if (arcCrv != null)
            {
                L.Add((arcCrv as Curve).DuplicateCurve());
                return true;
            }

            //必须是样条或搞不清楚的曲线。无论哪中方式，核心都是样条，处理即可
            NurbsCurve nCrv = crv.ToNurbsCurve();
            // A failed NURBS conversion adds nothing and returns false.
            if (nCrv == null) { return false; }

            double pu = nCrv.Domain.Min;
            double end = nCrv.Domain.Max;
            double u;

            // overrun records the list size before this curve, so the check after the loop can
            // tell whether this curve added anything, whatever earlier calls left in L.
            int overrun = L.Count;
            // Each C1 discontinuity u found after pu closes the piece [pu, u]; pu then advances to
            // u, so pieces are taken in parameter order.
            while (nCrv.GetNextDiscontinuity(Continuity.C1_locus_continuous, pu, end, out u))
            {
                Interval iv = new Interval(pu, u);
                // Pieces shorter than 1e-10 in parameter are skipped, but pu still advances, so
                // coincident breaks such as pu = u = 1.0 yield no empty piece.
                if (iv.Length < 1e-10)
                {
                    pu = u;
                    continue;
                }

                Curve seg = nCrv.DuplicateCurve();
                seg = seg.Trim(iv);

                // Trimmed pieces that fail validation are dropped without a message.
                if (seg.IsValid)
                {
                    L.Add(seg);
                }

                pu = u;
            }

            // If no piece was added, the curve had no usable break, and the whole NURBS curve is
            // kept as a single segment.
            if (L.Count == overrun)
            {
                L.Add(nCrv);
            }
            return true;
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.DecomposeCurve_24x24;
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{AFB96615-C59A-45c9-9CAC-E27ACB1C7CA0}"); }
        }
    }
}
