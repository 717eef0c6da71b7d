/*
 * Joins a list of points into a polyline, optionally closes it, and removes zero-length segments
 * before output. The closing flag is read first, then the points. Null and invalid points are
 * dropped, and fewer than two remaining points posts a warning. Closing appends the first point
 * only when the polyline is not already closed. DeleteShortSegments then removes segments between
 * coincident points, and the number removed is reported as a warning.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 创建连接数个点的多重直线。
    /// </summary>
    public class Component_Polyline : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_Polyline()
            : base("多重直线", "PLine", "创建连接数个点的多重直线。", "曲线", "Spline") { }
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
            pManager.AddPointParameter("顶点", "V", "多重直线顶点", GH_ParamAccess.list);
            pManager.AddBooleanParameter("封闭", "C", "封闭多重直线", GH_ParamAccess.item, false);
        }

        /// <summary>
        /// 注册所有输出参数。
        /// </summary>
        /// <param name="pManager">参数发送器。</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线", "Pl", "产生的多重直线", GH_ParamAccess.item);
        }

        /// <summary>
        /// 程序的主要部分。在此编写代码以计算组件的输出。
        /// </summary>
        /// <param name="DA">用于此组件输入/输出接口的对象。</param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //输入
            bool close = false;
            // The closing flag is read before the point list; if it cannot be read, the points are
            // never fetched.
            if (!DA.GetData(1, ref close)) return;

            var gh_pointList = new List<GH_Point>();
            if (!DA.GetDataList(0, gh_pointList)) return;

            //Sanity
            var inputPoints = new Polyline(gh_pointList.Count);
            foreach (var gh_point in gh_pointList)
            {
                if (gh_point != null && gh_point.IsValid)
                {
                    inputPoints.Add(gh_point.Value);
                }
            }
            if (inputPoints.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多重直线的点不足");
                return;
            }
            // IsClosed is true when the first and last points coincide, so an input that is
            // already closed does not get a duplicate closing point. Example: points A, B, C, D
            // with close true become A, B, C, D, A.
            if (close && !inputPoints.IsClosed)
            {
                inputPoints.Add(inputPoints.First);
            }

            //操作
            int deletedNum = inputPoints.DeleteShortSegments(1e-16);
            // One removed segment gets its own message with singular wording; larger counts go
            // through string.Format below.
            if (deletedNum == 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "1个零长度的分段被塌缩以创建有效的多重直线");
            }
            else if (deletedNum > 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, string.Format("{0}个零长度的分段被塌缩以创建有效的多重直线", deletedNum));
            }

            // The warnings above do not block output; the cleaned polyline is always set.
            DA.SetData(0, inputPoints);
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{71B5B089-500A-4ea6-81C5-2F960441A0E8}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.Polyline_24x24; }
        }
    }
}
