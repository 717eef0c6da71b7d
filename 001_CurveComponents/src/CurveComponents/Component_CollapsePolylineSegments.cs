/*
 * A Grasshopper component that reads one curve and a length tolerance, turns the curve into a
 * Polyline, and runs Polyline.CollapseShortSegments on it. It outputs the resulting polyline curve
 * and the count that CollapseShortSegments returns. A tolerance of zero or less sends the input
 * curve through unchanged with a count of 0. A curve that cannot be read as a polyline posts an
 * error and sets no outputs.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_CollapsePolylineSegments : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_CollapsePolylineSegments()
            : base("多重直线塌缩", "PCol", "塌缩多重直线曲线中的短分段。", "曲线", "Util") { }
        /// <summary>
        /// The tertiary flag puts the component in the third group of its panel. The obscure flag
        /// keeps it off the ribbon itself, so it only appears in the panel dropdown.
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "P", "多重直线曲线", GH_ParamAccess.item);
            // The default tolerance of 1.0 is in model units. Both inputs use item access, so each
            // curve in a list is solved on its own.
            pManager.AddNumberParameter("公差", "t", "分段长度公差", GH_ParamAccess.item, 1.0);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "Pl", "产生的多重直线", GH_ParamAccess.item);
            pManager.AddIntegerParameter("总数", "N", "已塌缩的分段数", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            Curve inputCurve = null;
            double tolerance = 0.0;
            if (!DA.GetData(0, ref inputCurve)) return;
            if (!DA.GetData(1, ref tolerance)) return;

            //Sanity
            if (tolerance <= 0.0)
            {
                // Output 1 is set to 0 rather than left empty, so downstream components still get
                // a count saying nothing was collapsed.
                DA.SetData(0, inputCurve);
                DA.SetData(1, 0);
                return;
            }

            Polyline inputPolyline;
            // TryGetPolyline only succeeds for curves made entirely of straight spans, so arcs or
            // smooth curves end up in the error branch below.
            if(!inputCurve.TryGetPolyline(out inputPolyline))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线不是多重直线");
                return;
            }

            //操作
            int collapsedSegmentNum = inputPolyline.CollapseShortSegments(tolerance);

            //输出
            DA.SetData(0, new GH_Curve(new PolylineCurve(inputPolyline)));
            // Example: with tolerance 1.0, a polyline whose segments measure 5, 0.3 and 4 has one
            // segment under the tolerance, and the count reported for it is 1.
            DA.SetData(1, collapsedSegmentNum);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{BE298882-28C9-45b1-980D-7192A531C9A9}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.CollapsePolyline_24x24; }
        }
    }
}
