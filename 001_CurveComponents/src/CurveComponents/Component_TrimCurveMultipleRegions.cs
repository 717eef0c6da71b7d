/*
 * Splits one curve against a list of region curves and sorts the pieces into two outputs. The
 * solving plane comes from the optional third input; when that is absent or invalid, it comes from
 * Component_TrimCurveRegion.FitPlane applied to the curve. IntersectCurveRegion supplies split
 * parameters. With none, the whole curve is tested once with IsCurveInRegion. Otherwise
 * Component_ShatterCurve.ShatterCurve cuts the curve at those parameters and each piece is tested.
 * Pieces that IsCurveInRegion accepts go to the first output and the rest to the second.
 */
using System;
using System.Collections.Generic;
using Grasshopper;
using Grasshopper.Kernel;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 切割一条曲线与多个区域，并得到这些区域内外的分段部分
    /// </summary>
    public class Component_TrimCurveMultipleRegions : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_TrimCurveMultipleRegions()
            : base("用多区域切割", "Trim",
                  "用多个区域切割曲线",
                  "Intersect", "区域")
        {
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddCurveParameter("区域", "R", "对应切割的多个区域", GH_ParamAccess.list);
            pManager.AddPlaneParameter("平面", "P", "(可选)解算平面。若被省略，则使用曲线最拟合的平面。", GH_ParamAccess.item);

            GH_InputParamManager gh_pm = pManager as GH_InputParamManager;
            // Making index 2 optional lets the component solve with no plane connected;
            // referencePlane then stays Plane.Unset.
            gh_pm[2].Optional = true;
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("内部", "Ci", "多区域内的分割曲线", GH_ParamAccess.list);
            pManager.AddCurveParameter("外部", "Co", "多区域外的分割曲线", GH_ParamAccess.list);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            Curve inputCurve = null;
            List<Curve> inputRegions = new List<Curve>();
            Plane referencePlane = Plane.Unset;
            if (!DA.GetData(0, ref inputCurve)) return;
            if (!DA.GetDataList(1, inputRegions)) return;
            // The return value is ignored because the plane is optional. A plane that is not
            // filled stays Plane.Unset, fails the IsValid check below, and so triggers plane
            // fitting.
            DA.GetData(2, ref referencePlane);

            //Sanity
            if (inputRegions.Count == 0)
            {
                // With no regions, both outputs are set with null and the solve ends before any
                // plane fitting or intersection.
                DA.SetDataList(0, null);
                DA.SetDataList(1, null);
                return;
            }
            // The break means only one warning is posted however many regions are open. Open
            // regions are still passed on to the intersection and containment calls, and null
            // entries are skipped by this check.
            foreach (var tempCurve in inputRegions)
            {
                if (tempCurve != null && !tempCurve.IsClosed)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "仅封闭切割用区域能被使用。");
                    break;
                }
            }

            //操作
            if (!referencePlane.IsValid)
            {
                // The fitted plane replaces both a missing input and an invalid one, so every
                // later call gets the same plane.
                referencePlane = Component_TrimCurveRegion.FitPlane(inputCurve);
            }

            // The same curve, region list and plane go to every later containment test, so all the
            // pieces are judged on one plane.
            double[] intersectParas = Component_TrimCurveRegion.IntersectCurveRegion(inputCurve, inputRegions, referencePlane);

            if (intersectParas.Length == 0)
            {
                // With no split parameters the curve is not cut, so a single test decides which
                // output gets the whole curve, and the other output is set with null.
                if (Component_TrimCurveRegion.IsCurveInRegion(inputCurve, inputRegions, referencePlane))
                {
                    DA.SetDataList(0, new[] { inputCurve });
                    DA.SetDataList(1, null);
                    return;
                }
                DA.SetDataList(0, null);
                DA.SetDataList(1, new[] { inputCurve });
                return;
            }
            // The parameters from IntersectCurveRegion go to ShatterCurve unchanged, and its
            // pieces are what gets classified below.
            Curve[] splitCurves = Component_ShatterCurve.ShatterCurve(inputCurve, intersectParas);

            var trimCurves = new List<Curve>();
            var untrimCurves = new List<Curve>();
            // Each piece goes into exactly one of the two lists, so together the lists hold every
            // piece in the order ShatterCurve returned them.
            foreach (var tempCurve in splitCurves)
            {
                if (Component_TrimCurveRegion.IsCurveInRegion(tempCurve, inputRegions, referencePlane))
                {
                    trimCurves.Add(tempCurve);
                }
                else
                {
                    untrimCurves.Add(tempCurve);
                }
            }

            //输出
            DA.SetDataList(0, trimCurves);
            DA.SetDataList(1, untrimCurves);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{26949C81-9B50-43b7-AC49-3203DEB6EEC7}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.TrimCurveMultipleRegions_24x24; }
        }
    }
}
