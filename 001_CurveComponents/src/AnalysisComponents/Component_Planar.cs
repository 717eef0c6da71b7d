/*
 * Tests whether a curve lies in a plane and reports a plane and a deviation. It first tries an
 * exact planar test within the document tolerance. If that fails, the curve's NURBS form is
 * sampled, a best-fit plane is computed from the samples, and the fit's RMS deviation is reported.
 * Whenever the exact test fails, the boolean output is false.
 */
using CurveComponents.Properties;
using System;
using System.Drawing;
using System.Windows.Forms;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using Rhino.UI;
using Rhino.UI.Controls;
using Rhino.Commands;
using System.Linq;
using Rhino.Collections;

namespace AnalysisComponents
{
    public class Component_Planar : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_Planar()
          : base("平面的", "平面的", "测试曲线的平面性。", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddBooleanParameter("平面的", "p", "曲线的平面性", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "曲线平面", GH_ParamAccess.item);
            pManager.AddNumberParameter("偏差", "D", "到曲线平面的偏差", GH_ParamAccess.item);
        }
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) { return; }

            Plane pln;
            // DocumentTolerance() is how far the curve may stray from the plane and still count as
            // planar; a curve that passes reports zero deviation.
            if (crv.TryGetPlane(out pln, DocumentTolerance()))
            {
                DA.SetData(0, true);
                DA.SetData(1, pln);
                DA.SetData(2, 0.0);
                return;
            }

            NurbsCurve nc = crv.ToNurbsCurve();

            // Without a NURBS form no points can be sampled, so the curve's frame at its start
            // parameter is output as the plane and the deviation is NaN.
            if (nc == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线无法被转换");
                crv.FrameAt(crv.Domain.Min, out pln);
                DA.SetData(0, false);
                DA.SetData(1, pln);
                DA.SetData(2, double.NaN);
                return;
            }

            var pts = new Point3dList();
            double t = nc.Domain.Min;
            double t_end = nc.Domain.Max;
            // The step is 1/500 of the domain, so about 500 points are taken; e.g. a domain of
            // [0,10] samples 0, 0.02, 0.04 and so on up to just below 10, since the loop never
            // evaluates t_end itself.
            double t_step = 0.002 * nc.Domain.Length;
            while (t < t_end)
            {
                pts.Add(nc.PointAt(t));
                t += t_step;
            }

            double rms = 0.0;
            // The deviation output is the RMS distance of the sampled points from the fitted
            // plane, not the largest distance.
            Plane.FitPlaneToPoints(pts, out pln, out rms);
            DA.SetData(0, false);
            DA.SetData(1, pln);
            DA.SetData(2, rms);
        }
        public override GH_Exposure Exposure
        {
            // Puts the component in the second section of its panel and flags it obscure.
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{5816EC9C-F170-4c59-AC44-364401FF84CD}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.CurvePlanarity_24x24;
            }
        }
    }
}
