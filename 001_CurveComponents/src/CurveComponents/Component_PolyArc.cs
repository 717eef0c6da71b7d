/*
 * Builds a chain of arcs and lines through a list of points and outputs it as one curve. The first
 * segment comes either from the first three points via Curve3Pt, or from the first two points and
 * the start tangent via Curve_SED. Each later segment comes from Curve_SED, seeded with the end
 * tangent of the segment before it. Curve_SED turns to ARC_SED for the arc unless the tangent runs
 * along the chord. When the close flag is set, BiArc.Solve may add a connecting curve at the end.
 */
using Rhino;
using Grasshopper.Kernel;
using System.Collections.Generic;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using System;
using System.Drawing;
using CurveComponents.Properties;

namespace CurveComponents
{
    public class Component_PolyArc : GH_Component
    {
        public Component_PolyArc()
            : base("多重圆弧", "PArc", "创建由圆弧和直线段组成的多重曲线。", "曲线", "Spline")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "多重圆弧顶点坐标", GH_ParamAccess.list);
            pManager.AddVectorParameter("切向", "T", "(可选)起始处的切线向量", GH_ParamAccess.item);
            pManager.AddBooleanParameter("封闭", "C", "封闭此多重圆弧曲线", GH_ParamAccess.item, false);
            pManager[1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重圆弧", "Crv", "产生的多重圆弧曲线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //UI --------------------------
            bool close = false;
            Vector3d tan = Vector3d.Unset;
            List<GH_Point> V = new List<GH_Point>();
            if (!DA.GetDataList(0, V))
                return;
            if (!DA.GetData(2, ref close))
                return;
            // The tangent is optional, so its read result is ignored. When nothing arrives, tan
            // stays Unset, and tan.IsValid picks the tangent-free branches below.
            DA.GetData(1, ref tan);

            //Clean
            V = DA.Util_RemoveNullRefs(V);
            if (V.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多重圆弧的点不足");
                return;
            }

            //Curve ------------------------
            if (V.Count == 2)
            {
                // With exactly two points there is a single segment. Without a tangent it is a
                // plain line. With a tangent it comes from Curve_SED, and when closing is asked
                // and the result is an arc, it is replaced by the full circle that arc lies on.
                if (!tan.IsValid)
                {
                    if (close)
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "于两点间的直线多重圆弧不可能被封闭");
                    DA.SetData(0, new Line(V[0].Value, V[1].Value));
                    return;
                }
                else
                {
                    Curve arc = Curve_SED(V[0].Value, V[1].Value, tan);
                    if (arc == null)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "多重圆弧输入是无效的");
                        return;
                    }
                    
                    if (close && arc.IsArc())
                    {
                        ArcCurve _arc = (ArcCurve)arc;
                        arc = new ArcCurve(new Circle(_arc.Arc));
                    }

                    DA.SetData(0, arc);
                    return;
                }
            }
            PolyCurve pl = new PolyCurve();

            Curve Ci = null;
            int start = 0;
            // Without a start tangent the first segment is the arc or line through the first
            // three points.
            if (!tan.IsValid)
            {
                Ci = Curve3Pt(V[0].Value, V[1].Value, V[2].Value);
                start = 3;
            }
            else
            {
                Ci = Curve_SED(V[0].Value, V[1].Value, tan);
                start = 2;
            }
            if (Ci == null)
                return;
            pl.Append(Ci);

            for (int i = start; i < V.Count; i++)
            {
                // Seeding each segment with the previous segment's end tangent makes the joints
                // tangent-continuous. A null segment ends the solve with no output.
                Ci = Curve_SED(V[i - 1].Value, V[i].Value, Ci.TangentAt(Ci.Domain.Max));
                if (Ci == null)
                    return;
                pl.Append(Ci);
            }

            // The chain's end point and tangent and its start point and tangent go to BiArc.Solve.
            // Only the curve it returns in c is appended.
            if (close)
            {
                Interval interval = pl.Domain;
                Arc a1 = Arc.Unset, a2 = Arc.Unset;
                Curve c = null;
                BiArc.Solve(
                    pl.PointAtEnd, pl.TangentAt(interval.Max),
                    pl.PointAtStart, pl.TangentAt(interval.Min),
                    out a1, out a2, out c);
                if (c != null)
                    pl.Append(c);
            }

            DA.SetData(0, pl);
        }
        /// <summary>
        /// Returns null when A and C coincide. Returns a line from A to C when B's unit direction
        /// from A exactly equals C's. Otherwise returns the arc through A, B and C.
        /// </summary>
        public static Curve Curve3Pt(Point3d A, Point3d B, Point3d C)
        {
            Vector3d V1 = B - A;
            Vector3d V2 = C - A;

            if (V2.Length == 0) return null;

            V1.Unitize();
            V2.Unitize();
            if(V1==V2)
            {
                Line l = new Line(A, C);
                return new LineCurve(l);
            }

            Arc arc = new Arc(A, B, C);
            return new ArcCurve(arc);
        }
        /// <summary>
        /// Returns null for coincident ends. IsParallelTo reports parallel and antiparallel alike
        /// as nonzero, so a tangent within one degree of the chord either way gives a line; any
        /// other tangent gives the arc from ARC_SED.
        /// </summary>
        public static Curve Curve_SED(Point3d S, Point3d E, Vector3d D)
        {
            Vector3d SE = E - S;
            if (SE.Length == 0) return null;
            SE.Unitize();
            D.Unitize();
            if (SE.IsParallelTo(D, RhinoMath.ToRadians(1)) != 0)
            {
                Line l = new Line(S, E);
                return new LineCurve(l);
            }
            Arc ARC = ARC_SED(S, E, D);
            return new ArcCurve(ARC);
        }
        public static Arc ARC_SED(Point3d S, Point3d E, Vector3d D)
        {
            Vector3d tan = D;
            Vector3d x = E - S;
            if (x.Length.Equals(0))
                return Arc.Unset;
            x.Unitize();
            tan.Unitize();
            // The sum of the unit chord and unit tangent bisects them, and that bisector points
            // from S to the arc's midpoint. The midpoint projects onto the chord's middle, and
            // vecNormal*tan is the cosine of the half angle, so dividing half the chord by it
            // gives the distance. Example: S (0,0,0), E (2,0,0), D (0,1,0) gives dot 0.707 and
            // middle point (1,1,0), a half circle of radius 1.
            Vector3d vecNormal = x + tan;
            vecNormal.Unitize();
            vecNormal *= 0.5 * S.DistanceTo(E) / (vecNormal * tan);
            return new Arc(S, S + vecNormal, E);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// This fixed Guid identifies the component in saved definitions.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{7159EF59-E4EF-44b8-8CB2-91231E278292}"); }
        }

        protected override Bitmap Icon
        {
            get { return Resources.Polyarc_24x24; }
        }
    }
}
