/*
 * Projects two points perpendicularly onto a guide line and outputs the segment between the two
 * projections. The result therefore always lies on the guide's infinite line. ClosestPoint is
 * called with limitToFiniteSegment set to false, so projections can fall beyond the guide's ends.
 * Any missing or invalid input ends the solve with no output.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 从四点创建直线
    /// </summary>
    public class Component_Line4Pt : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_Line4Pt()
            : base("直线4点", "Ln4Pt", "从四点创建直线", "曲线", "Primitive") { }
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddLineParameter("直线", "L", "导引直线", GH_ParamAccess.item);
            pManager.AddPointParameter("点A", "A", "要投影到导引上的第一点。", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "要投影到导引上的第二点。", GH_ParamAccess.item);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddLineParameter("直线", "L", "于A和B间的直线段", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            Line guideLine = Line.Unset;
            Point3d startPoint = Point3d.Unset;
            Point3d endPoint = Point3d.Unset;
            if (!DA.GetData(0, ref guideLine)) return;
            if (!DA.GetData(1, ref startPoint)) return;
            if (!DA.GetData(2, ref endPoint)) return;

            //Sanity
            if (!guideLine.IsValid) return;
            if (!startPoint.IsValid) return;
            if (!endPoint.IsValid) return;

            //操作
            Point3d startPoint2 = guideLine.ClosestPoint(startPoint, false);
            // If both points project to the same spot, the output line has zero length.
            Point3d endPoint2 = guideLine.ClosestPoint(endPoint, false);

            //输出
            DA.SetData(0, new Line(startPoint2, endPoint2));
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{B9FDE5FA-D654-4306-8EE1-6B69E6757604}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.Line2Pt_24x24; }
        }
    }
}
