/*
 * Smooths a polyline curve by applying Polyline.Smooth with a given strength a given number of
 * times. Each pass works on the result of the pass before it. A curve that is not a polyline posts
 * an error. An invalid curve, a non-finite strength or a pass count of zero or less ends the solve
 * with no output.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 平滑多重直线曲线的顶点
    /// </summary>
    public class Component_SmoothPolyline : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_SmoothPolyline()
            : base("平滑多重直线", "SmoothPLine", "平滑多重直线曲线的顶点", "曲线", "Util") { }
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
            pManager.AddCurveParameter("多重直线", "P", "要平滑的多重直线", GH_ParamAccess.item);
            // The strength reaches Smooth exactly as entered; the description's 0 to 1 range is
            // not applied in this component.
            pManager.AddNumberParameter("强度", "S", "平滑强度(0=无,1=最大)", GH_ParamAccess.item, 1.0);
            pManager.AddIntegerParameter("次数", "T", "应用平滑操作的次数", GH_ParamAccess.item, 1);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "P", "已平滑的多重直线", GH_ParamAccess.item);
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
            // This IsValid check comes before the polyline conversion, so an invalid curve ends
            // the solve without an error message.
            if (!inputCurve.IsValid) { return; }

            Polyline inputPolyline;
            if(!inputCurve.TryGetPolyline(out inputPolyline))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入曲线非多重直线");
                return;
            }

            double strength = double.NaN;
            if (!DA.GetData(1, ref strength)) return;
            if (!RhinoMath.IsValidDouble(strength)) { return; }

            int times = 0;
            if (!DA.GetData(2, ref times)) return;
            // A count of zero or less sets no output, rather than passing the polyline through
            // unchanged.
            if (times <= 0) { return; }

            //操作
            for (int i = 0; i < times; i++)
            {
                inputPolyline.Smooth(strength);
            }

            //输出
            DA.SetData(0, inputPolyline);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{5C5FBC42-3E1D-4081-9CF1-148D0B1D9610}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.SmoothPolyline_24x24; }
        }
    }
}
