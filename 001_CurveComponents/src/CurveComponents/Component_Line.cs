/*
 * Builds a straight Line between two input points, and ends without output when either point is
 * missing or invalid.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 于两点间创建直线
    /// </summary>
    public class Component_Line : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_Line()
            : base("直线", "Ln", "于两点间创建一条直线", "曲线", "Primitive") { }
        /// <summary>
        /// The primary flag puts the component in the first group of its panel.
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("起点", "A", "直线起点", GH_ParamAccess.item);
            pManager.AddPointParameter("终点", "B", "直线终点", GH_ParamAccess.item);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddLineParameter("直线", "L", "直线段", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            Point3d startPoint = Point3d.Unset;
            // Both points start as Point3d.Unset, so the IsValid checks below can only pass for
            // values actually read from the inputs.
            Point3d endPoint = Point3d.Unset;
            // GetData returns false, for example on an empty input, and the solve then ends with
            // the output left unset.
            if (!DA.GetData(0, ref startPoint)) return;
            if (!DA.GetData(1, ref endPoint)) return;

            //Sanity
            if (!startPoint.IsValid) return;
            // IsValid rejects unset or non-finite coordinates. Two identical points still pass and
            // give a zero-length Line.
            if (!endPoint.IsValid) return;

            //输出
            DA.SetData(0, new Line(startPoint, endPoint));
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{4C4E56EB-2F04-43f9-95A3-CC46A14F495A}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.LineAB_24x24; }
        }
    }
}
