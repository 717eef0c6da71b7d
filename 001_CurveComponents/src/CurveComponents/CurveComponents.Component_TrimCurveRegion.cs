using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Collections;
using Rhino.Geometry.Collections;
using Rhino.Geometry.Intersect;
using System.Collections;
using System.Linq;

namespace CurveComponents
{
    /// <summary>
    /// Splits a curve at a closed planar region and sorts the pieces by containment, working in a
    /// chosen or best-fit plane; runs synchronously.
    /// </summary>
    public class Component_TrimCurveRegion : GH_Component
    {
        /// <summary>
        /// Each implementation of GH_Component must provide a public 
        /// constructor without any arguments.
        /// Category represents the Tab in which the component will appear, 
        /// Subcategory the panel. If you use non-existing tab or panel names, 
        /// new tabs/panels will automatically be created.
        /// </summary>
        public Component_TrimCurveRegion()
          : base("用区域切割", "Trim", "用区域切割曲线", "Intersect", "区域")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddCurveParameter("区域", "R", "对应切割的区域", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "(可选)解算平面。若被省略，则使用曲线最拟合的平面。", GH_ParamAccess.item);
            // The plane is optional; when it is left out, a plane fitted to the curve is used.
            pManager[2].Optional = true;
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("内部", "Ci", "此区域内的分割曲线", GH_ParamAccess.list);
            pManager.AddCurveParameter("外部", "Co", "此区域外的分割曲线", GH_ParamAccess.list);
        }
        
        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //Collect Inputs
            Curve crv = null;
            Curve reg = null;
            Plane pln = Plane.Unset;


            if (!DA.GetData(0, ref crv)) { return; }
            if (!DA.GetData(1, ref reg)) { return; }

            // An open region only triggers a warning, but IsCurveInRegion then always returns
            // false, so every piece lands in the outside list.
            if(! reg.IsClosed)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线应仅被一个封闭区域切割。");
            }

            //Default value of the plane
            if (!DA.GetData(2, ref pln))
            {
                // The plane is fitted to the cut curve, not the region.
                pln = FitPlane(crv);
            }


            //Compile Inputs

            //Find Intersection Points of crv and reg
            double[] param = IntersectCurveRegion(crv, reg, pln);


            //CASE: NO INTERSECTIONS
            if (param.Length == 0)
            {

                // With no crossings the whole curve falls on one side, decided by its midpoint.
                if (IsCurveInRegion(crv, reg, pln))
                {
                    DA.SetDataList(0, new Curve[] { crv });
                    DA.SetDataList(1, null);

                }
                else
                {
                    DA.SetDataList(0, null);
                    DA.SetDataList(1, new Curve[] { crv });
                }


                return;
            }

            //CASE: WITH INTERSECTIONS
            
            Curve[] segs = Component_ShatterCurve.ShatterCurve(crv, param);
            
            List<Curve> ci = new List<Curve>();
            List<Curve> co = new List<Curve>();
            foreach (Curve seg in segs)
            {
                // Classification tests each piece's parameter midpoint, which is sound only
                // because pieces are split at every crossing.
                if (IsCurveInRegion(seg, reg, pln))
                    ci.Add(seg);
                else
                    co.Add(seg);
            }

            DA.SetDataList(0, ci);
            DA.SetDataList(1, co);
            
            
        }

        /// <summary>
        ///     <para>Find a plane that fits a curve</para>
        /// </summary>
        /// <param name="crv">(Curve) The curve</param>
        /// <returns>
        /// <para>Plane the fit curve</para>
        /// </returns>
        /// <search>
        ///     plane, fit, curve
        /// </search>
        public static Plane FitPlane(Curve crv)
        {
            // A null curve or too few points falls back to WorldXY, so callers always get a usable
            // plane.
            if (crv == null) return Plane.WorldXY;
            List<Point3d> pts = new List<Point3d>();
            AppendCurvePointsToSet(crv, pts);
            return FitPlane(pts);
        }
        /// <summary>
        ///     <para>Find a plane that fits a curve</para>
        /// </summary>
        /// <param name="crv">(Curve) The curve</param>
        /// <returns>
        /// <para>Plane the fit curve</para>
        /// </returns>
        /// <search>
        ///     plane, fit, curve
        /// </search>
        public static Plane FitPlane(List<Curve> crv)
        {
            if (crv == null) return Plane.WorldXY;
            if (crv.Count == 0) return Plane.WorldXY;
            List<Point3d> pts = new List<Point3d>();
            foreach(Curve c in crv)
            {
                AppendCurvePointsToSet(c, pts);
            }
            return FitPlane(pts);
        }
        /// <summary>
        ///     <para>Find a plane that fits a list of points</para>
        /// </summary>
        /// <param name="pts">
        ///     (IEnumerable&lt;Point3d&gt;) The points
        /// </param>
        /// <returns>
        /// <para>Plane The fit plane</para>
        /// </returns>
        /// <search>
        ///     plane, fit, point, points
        /// </search>
        public static Plane FitPlane(List<Point3d> pts)
        {
            if (pts == null) return Plane.WorldXY;
            if (pts.Count == 0) return Plane.WorldXY;
            // With a single point a fit is undefined, so the plane is world-aligned through that
            // point.
            if (pts.Count == 1) return new Plane(pts[0], Vector3d.XAxis, Vector3d.YAxis);
            Plane output;
            PlaneFitResult res = Plane.FitPlaneToPoints(pts, out output);
            switch (res)
            {
                case PlaneFitResult.Success: return output;
                // An inconclusive fit, such as collinear points, still returns the computed plane;
                // only other outcomes drop to WorldXY.
                case PlaneFitResult.Inconclusive: return output;

            }
            return Plane.WorldXY;
        }
        static void AppendCurvePointsToSet(Curve crv, List<Point3d> pts)
        {
            double min = crv.Domain.Min;
            double max = crv.Domain.Max;
            // Sample count is three per span, clamped to the range 6 to 30; for example 4 spans
            // give 12 and 20 spans give 30.
            int divisions = 3 * crv.SpanCount;
            divisions = Math.Max(divisions, 6);
            divisions = Math.Min(divisions, 30);
            double divStep = 1.0 / divisions;
            // Stepping in floats may skip the final value 1, so the end point is not always
            // sampled.
            for (double anim = 0; anim <= 1; anim += divStep)
            {
                double indexNumber = min + anim * (max - min);
                Point3d pt = crv.PointAt(indexNumber);
                pts.Add(pt);
            }
        }

        public static bool IsCurveInRegion(Curve crv, Curve reg, Plane pln)
        {
            if (crv == null) return false;
            if (reg == null) return false;
            if (!reg.IsClosed) return false;
            Point3d midPoint = crv.PointAt(crv.Domain.Mid);
            // Points on the boundary count as inside, because anything other than Outside is
            // accepted.
            if (reg.Contains(midPoint, pln, GH_Component.DocumentTolerance()) != PointContainment.Outside)
                return true;  
            return false;
        }
        /// <summary>
        /// Inside if the midpoint is inside or on any closed curve in the list; open curves are
        /// ignored.
        /// </summary>
        public static bool IsCurveInRegion(Curve crv, List<Curve> reg, Plane pln)
        {
            if (crv == null) return false;
            if (reg == null) return false;
            Point3d midPoint = crv.PointAt(crv.Domain.Mid);
            double tolerance = GH_Component.DocumentTolerance();
            foreach (Curve r in reg)
            {
                if (r.IsClosed)
                {
                    PointContainment cont = r.Contains(midPoint, pln, tolerance);
                    if (cont != PointContainment.Outside)
                        return true;
                }
            }
            return false;
        }
        public static double[] IntersectCurveRegion(Curve crv, Curve reg, Plane pln)
        {
            if (crv == null) return new double[] { };
            if (reg == null) return new double[] { };
            // Both curves are projected onto the plane, so curves that cross only in that view are
            // still cut.
            Transform flat = Transform.PlanarProjection(pln);
            Curve crvB = crv.DuplicateCurve();
            Curve regB = reg.DuplicateCurve();
            crvB.Transform(flat);
            regB.Transform(flat);
            
            double tolerance = GH_Component.DocumentTolerance();
            // Parameter A belongs to the projected copy; a planar projection keeps the curve
            // parameterisation, so the values also apply to the original curve.
            CurveIntersections intxs = Intersection.CurveCurve(crvB, regB, tolerance, tolerance * 3 );
            if (intxs == null) return new double[] { };
            if (intxs.Count == 0) return new double[] { };
            List<double> divs = new List<double>() { };
            for (int i = 0; i < intxs.Count; i++)
            {
                divs.Add(intxs[i].ParameterA);
            }
            // Sorted ascending because shattering expects parameters in increasing order.
            divs.Sort();

            return divs.ToArray();
        }
        public static double[] IntersectCurveRegion(Curve crv, List<Curve> reg, Plane pln)
        {
            if (crv == null) return new double[] { };
            if (reg == null) return new double[] { };
            if (reg.Count == 0) return new double[] { };
            Transform flat = Transform.PlanarProjection(pln);
            Curve crvB = crv.DuplicateCurve();
            crvB.Transform(flat);

            double tolerance = GH_Component.DocumentTolerance();
            List<double> divs = new List<double>() { };

            foreach (Curve r in reg)
            {
                Curve regB = r.DuplicateCurve();
                regB.Transform(flat);
                CurveIntersections intxs = Intersection.CurveCurve(crvB, regB, tolerance, tolerance * 3);
                if (intxs != null && intxs.Count != 0)
                {
                    for (int i = 0; i < intxs.Count; i++)
                    {
                        divs.Add(intxs[i].ParameterA);
                    }
                }
            }
            // Parameters from all regions are merged before sorting, so duplicates at shared
            // crossings may remain.
            divs.Sort();

            return divs.ToArray();
        }

        /// <summary>
        /// Provides an Icon for the component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.TrimCurveRegion_24x24;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{3092CAF0-7CF9-4885-BCC0-E635D878832A}"); }
        }
    }
}
