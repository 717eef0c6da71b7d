/*
 * Builds a PolyCurve through a list of vertices from chained segments made by Component_PolyArc's
 * static helpers. Curve3Pt makes the first segment from the first three vertices. Each later
 * vertex adds a Curve_SED segment from the previous vertex to it, and that segment is given the
 * end tangent of the segment before it. Null or invalid points are skipped; two points give a
 * straight Line and fewer post a warning.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 创建由圆弧和直线段组成的多重圆弧曲线。
    /// </summary>
    public class Component_PolyArc_OBSOLETE : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_PolyArc_OBSOLETE()
            : base("多重圆弧", "PArc", "创建由圆弧和直线段组成的多重曲线。", "曲线", "Spline") { }

        public override GH_Exposure Exposure
        {
            // The hidden flag keeps the component off the panels.
            get { return GH_Exposure.hidden; }
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "多重圆弧顶点坐标", GH_ParamAccess.list);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重圆弧", "Crv", "产生的多重圆弧曲线", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            var gh_pointList = new List<GH_Point>();
            if (!DA.GetDataList(0, gh_pointList)) return;

            //将GH_Point转换为Point3d
            List<Point3d> controlPoints = new List<Point3d>();
            foreach (var gh_point in gh_pointList)
            {
                if (gh_point == null) continue;
                if (!gh_point.IsValid) continue;
                controlPoints.Add(gh_point.Value);
            }
            if (controlPoints.Count < 2)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多重圆弧的点不足");
                return;
            }
            if (controlPoints.Count == 2)
            {
                // Two points are too few for Curve3Pt, so the output is the straight Line between
                // them.
                DA.SetData(0, new Line(controlPoints[0], controlPoints[1]));
                return;
            }

            //输出多重圆弧曲线
            PolyCurve polyArc = new PolyCurve();

            //生成第一段圆弧
            Curve newCurve = Component_PolyArc.Curve3Pt(controlPoints[0], controlPoints[1], controlPoints[2]);
            polyArc.Append(newCurve);

            //生成其它分段
            for (int i = 3; i < controlPoints.Count; i++)
            {
                // Each segment starts at vertex i-1, ends at vertex i, and is given the tangent at
                // Domain.Max of the previous segment. Example with five vertices: Curve3Pt covers
                // vertices 0 to 2, then i=3 covers 2 to 3 and i=4 covers 3 to 4.
                newCurve = Component_PolyArc.Curve_SED(controlPoints[i - 1], controlPoints[i], newCurve.TangentAt(newCurve.Domain.Max));
                if (newCurve == null)
                {
                    // A null segment ends the solve without setting the output, so the partly
                    // built PolyCurve is discarded.
                    return;
                }
                polyArc.Append(newCurve);
            }
            DA.SetData(0, polyArc);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{A5E4F966-417E-465d-AFA9-F6607AFEA056}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.Polyarc_24x24; }
        }
    }
}
