/*
 * Fits a straight line through a list of points and trims it so it just spans them. Null or
 * invalid items are dropped first. Fewer than two remaining points is an error, and exactly two
 * are joined directly. Three or more go through Line.TryFitLineToPoints. The fitted line is then
 * cut to the smallest and largest closest-point parameters among the inputs, so its ends are the
 * projections of the two outermost points along the fit.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Collections;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 将一组点拟合为一条直线
    /// </summary>
    public class Component_LineFitPoints : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_LineFitPoints()
            : base("拟合直线", "FLine", "将一组点拟合为一条直线", "曲线", "Primitive") { }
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
            pManager.AddPointParameter("点", "P", "要拟合的点", GH_ParamAccess.list);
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
            var gh_pointList = new List<GH_Point>();
            if (!DA.GetDataList(0, gh_pointList)) return;

            //Sanity
            Point3dList inputPoints = new Point3dList(gh_pointList.Count);
            foreach (var gh_point in gh_pointList)
            {
                if (gh_point != null && gh_point.IsValid)
                {
                    inputPoints.Add(gh_point.Value);
                }
            }
            if (inputPoints.Count < 2)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你至少需要两个点");
                return;
            }
            // Two points skip fitting entirely, and the order they come in sets the direction of
            // the line.
            if (inputPoints.Count == 2)
            {
                DA.SetData(0, new Line(inputPoints[0], inputPoints[1]));
                return;
            }

            //操作
            Line fitLine;
            // A false return from the fit posts an error and leaves the output unset.
            if (!Line.TryFitLineToPoints(inputPoints, out fitLine))
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "直线拟合失败");
                return;
            }

            // ClosestParameter measures along the fitted line's own parameterization, on the
            // infinite line, so values can be negative or above 1. Seeding both bounds with point
            // 0 avoids sentinel values, which is why the loop starts at index 1.
            double startParameter = fitLine.ClosestParameter(inputPoints[0]);
            double endParameter = startParameter;
            for (int i = 1; i < inputPoints.Count; i++)
            {
                //获取最靠近此点的直线点
                double t = fitLine.ClosestParameter(inputPoints[i]);
                startParameter = Math.Min(startParameter, t);
                // Example: parameters 0.4, -0.2 and 1.3 leave start at -0.2 and end at 1.3, and
                // PointAt turns those into the output's end points.
                endParameter = Math.Max(endParameter, t);
            }

            //输出
            DA.SetData(0, new Line(fitLine.PointAt(startParameter), fitLine.PointAt(endParameter)));
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{1F798A28-9DE6-47b5-8201-CAC57256B777}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.FitLineToPoints_24x24; }
        }
    }
}
