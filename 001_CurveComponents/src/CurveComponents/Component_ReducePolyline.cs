/*
 * Simplifies a polyline curve by removing vertices within a tolerance through
 * Polyline.ReduceSegments. It reports how many vertices were dropped by comparing the point count
 * before and after. An invalid curve or tolerance ends the solve with no message, and a curve that
 * is not a polyline posts an error.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 通过移除最不重要的顶点来缩减多重直线。
    /// </summary>
    public class Component_ReducePolyline : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_ReducePolyline()
            : base("缩减", "RedPLine", "通过移除最不重要的顶点来缩减多重直线。", "曲线", "Util") { }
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
            pManager.AddCurveParameter("多重直线", "P", "要缩减的多重直线", GH_ParamAccess.item);
            // The default tolerance of 1.0 is in model units and is passed to ReduceSegments as
            // the allowed deviation.
            pManager.AddNumberParameter("公差", "T", "公差(原始与缩减后的之间的允许偏差)", GH_ParamAccess.item, 1.0);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "P", "已缩减的曲线", GH_ParamAccess.item);
            pManager.AddIntegerParameter("缩减", "R", "缩减时被移除的顶点数", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            Curve inputCurve = null;
            if (!DA.GetData(0, ref inputCurve)) return;
            // IsValid is checked before TryGetPolyline, so a broken curve ends the solve silently
            // instead of reporting that it is not a polyline.
            if (!inputCurve.IsValid) { return; }
            Polyline inputPolyline;
            if(!inputCurve.TryGetPolyline(out inputPolyline))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入曲线非多重直线");
                return;
            }

            double tolerance = double.NaN;
            if (!DA.GetData(1, ref tolerance)) return;
            // IsValidDouble rejects NaN, infinities and RhinoMath.UnsetValue before the tolerance
            // reaches ReduceSegments.
            if (!RhinoMath.IsValidDouble(tolerance)) { return; }

            //操作
            int ogCount = inputPolyline.Count;
            inputPolyline.ReduceSegments(tolerance);

            //输出
            DA.SetData(0, inputPolyline);
            DA.SetData(1, ogCount - inputPolyline.Count);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{884646C3-0E70-4ad1-90C5-42601EE26450}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.ReducePolyline_24x24; }
        }
    }
}
