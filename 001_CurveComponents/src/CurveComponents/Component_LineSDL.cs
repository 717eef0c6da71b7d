/*
 * Creates a line segment from a start point, a direction vector and a length. The direction is
 * unitized, scaled by the length and added to the start point to give the end point. The direction
 * defaults to the world Z axis and the length to 1.0. The init-code hook lets text typed when the
 * component is placed fill the length input.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 创建一个由起点、切线和长度定义的直线段
    /// </summary>
    public class Component_LineSDL : GH_Component, IGH_InitCodeAware
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_LineSDL()
            : base("直线SDL", "直线", "创建一个由起点、切线和长度定义的直线段", "曲线", "Primitive") { }
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }

        /// <summary>
        /// 将初始代码赋给长度输入
        /// </summary>
        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Index 2 is the length input as registered in RegisterInputParams, so reordering the
            // inputs means updating this index too.
            this.AssignInitCodeToInputParameter(2, code);
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("始端", "S", "直线起点", GH_ParamAccess.item);
            pManager.AddVectorParameter("方向", "D", "直线切线(方向)", GH_ParamAccess.item, Vector3d.ZAxis);
            pManager.AddNumberParameter("长度", "L", "直线长度", GH_ParamAccess.item, 1.0);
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
            Vector3d direction = Vector3d.Unset;
            double length = double.NaN;
            if (!DA.GetData(0, ref startPoint)) return;
            if (!DA.GetData(1, ref direction)) return;
            if (!DA.GetData(2, ref length)) return;

            //Sanity
            if (!startPoint.IsValid) return;
            if (!direction.IsValid) return;
            // IsValidDouble rejects NaN, infinities and RhinoMath.UnsetValue, so only a finite
            // length reaches the scaling step.
            if (!RhinoMath.IsValidDouble(length)) return;

            //操作
            direction.Unitize();
            // A negative length makes the segment run opposite to the direction. Example: start
            // (1,1,0), direction (0,3,4) and length 10 unitize to (0,0.6,0.8), scale to (0,6,8),
            // and end at (1,7,8).
            direction *= length;

            //输出
            DA.SetData(0, new Line(startPoint, startPoint + direction));
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{4C619BC9-39FD-4717-82A6-1E07EA237BBE}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.LineSDL_24x24; }
        }
    }
}
