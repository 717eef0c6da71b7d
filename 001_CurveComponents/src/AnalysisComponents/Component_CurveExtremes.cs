/*
 * Finds the highest and lowest points of a curve along the Z axis of a given plane. SolveInstance
 * recentres the plane on the curve's bounding box and places two parallel planes, one well below
 * and one well above the curve. It flattens a copy of the curve onto each plane and takes the
 * point of the original curve nearest to each flattened copy. A point's distance to the lower copy
 * can be no less than its height above that plane, so the lowest point wins there, and likewise
 * the highest point wins for the upper copy.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
    public class Component_CurveExtremes : GH_Component
    {
        public Component_CurveExtremes() : base("极值", "X-tremez", "查找曲线上的极值(最高点和最低点)。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "基准曲线", GH_ParamAccess.item);
            // The plane defaults to WorldXY, so without input the extremes are measured along
            // world Z.
            pManager.AddPlaneParameter("平面", "P", "平面的极值方向。", GH_ParamAccess.item, Plane.WorldXY);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("最高", "H", "曲线上的最高点。", GH_ParamAccess.item);
            pManager.AddPointParameter("最低", "L", "曲线上的最低点。", GH_ParamAccess.item);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            #region input
            Curve C = null;
            if (!DA.GetData(0, ref C)) { return; }

            Plane pl = Plane.Unset;
            if (!DA.GetData(1, ref pl)) { return; }
            // An invalid plane ends the solve with no output, as does a missing curve or an
            // invalid bounding box.
            if (!pl.IsValid) { return; }
            #endregion

            #region calc
            BoundingBox bbox = C.GetBoundingBox(false);
            if (!bbox.IsValid) { return; }

            // Only the origin moves; the axes keep the input orientation, so the direction of
            // measurement is unchanged.
            pl.Origin = bbox.Center;

            //计算正北和正南
            Plane planeBelow = pl;
            Plane planeAbove = pl;
            // Twice the diagonal puts both planes past every point of the curve, since no point
            // lies more than half a diagonal from the centre; with a diagonal of 10 the planes sit
            // 20 units away, so neither flattened copy can cross the curve.
            planeBelow.Translate(2.0 * bbox.Diagonal.Length * -pl.ZAxis);
            planeAbove.Translate(2.0 * bbox.Diagonal.Length * pl.ZAxis);

            //计算项目列表
            Curve curveBelow = C.DuplicateCurve();
            Curve curveAbove = C.DuplicateCurve();
            // The curve projected below gives the lowest point; the one projected above, the highest.
            curveBelow.Transform(Transform.PlanarProjection(planeBelow));
            curveAbove.Transform(Transform.PlanarProjection(planeAbove));

            Point3d lowestPoint;
            Point3d lowestOnProjection;
            C.ClosestPoints(curveBelow, out lowestPoint, out lowestOnProjection);

            Point3d highestPoint;
            Point3d highestOnProjection;
            C.ClosestPoints(curveAbove, out highestPoint, out highestOnProjection);
            #endregion

            #region output
            // Outputs are set by registration index, so 0 is H and 1 is L.
            DA.SetData(1, lowestPoint); //最低 == 最上 投影南
            DA.SetData(0, highestPoint); //最高 == 最下 投影北
            #endregion
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{EBD6C758-19AE-4d74-AED7-B8A0392FF743}"); }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.CurveExtremes_24x24;
            }
        }
    }
}
