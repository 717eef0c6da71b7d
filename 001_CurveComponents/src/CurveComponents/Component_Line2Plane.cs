/*
 * Builds a segment on a guide line, between the points where the guide meets plane A and plane B.
 * Each plane is intersected with the guide through Intersection.LinePlane, which gives a line
 * parameter. Those two parameters become points through PointAt, and the points become the output
 * Line. If either intersection fails, an error naming that plane is posted and the solve ends. The
 * parameters can fall outside 0..1, so the result can extend past the guide's own ends.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

// 为新组件使用此命名空间，将其合并到群集保存路径的最后一个分支
namespace CurveComponents
{
    /// <summary>
    /// 于两平面间创建直线
    /// </summary>
    public class Component_Line2Plane : GH_Component
    {
        /// <summary>
        /// 每次添加新组件实例时，将分配一个新的 guid
        /// <para>在最后，生成新的 Guid</para>
        /// </summary>
        public Component_Line2Plane()
            : base("直线2平面", "Ln2Pl", "于两平面间创建直线", "曲线", "Primitive") { }
        public override GH_Exposure Exposure
        {
            // The primary flag puts the component in the first panel group; the obscure flag keeps
            // it out of the ribbon and in the dropdown only.
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// 注册所有输入参数。
        /// </summary>
        /// <param name="pManager">参数接收器。</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddLineParameter("直线", "L", "导引直线", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面A", "A", "要与此导引相交的第一个平面", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面B", "B", "要与此导引相交的第二个平面", GH_ParamAccess.item);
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
            // Plane.Unset starts the planes invalid, so only planes actually read from the inputs
            // get past the IsValid checks.
            Plane startPlane = Plane.Unset;
            Plane endPlane = Plane.Unset;
            if (!DA.GetData(0, ref guideLine)) return;
            if (!DA.GetData(1, ref startPlane)) return;
            if (!DA.GetData(2, ref endPlane)) return;

            //Sanity
            if (!guideLine.IsValid) return;
            if (!startPlane.IsValid) return;
            if (!endPlane.IsValid) return;

            //操作
            double t1 = double.NaN;
            double t2 = double.NaN;
            // LinePlane returns false when the guide is parallel to the plane, because then there
            // is no single crossing parameter.
            if (!Intersection.LinePlane(guideLine, startPlane, out t1))
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "导引无法于平面A相交");
                return;
            }
            if (!Intersection.LinePlane(guideLine, endPlane, out t2))
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "导引无法于平面B相交");
                return;
            }
            // Parameter 0 is guideLine.From and 1 is guideLine.To. Example: a guide from (0,0,0)
            // to (10,0,0), plane A at x=2 and plane B at x=15 give t1=0.2 and t2=1.5, so the
            // output runs from (2,0,0) to (15,0,0).
            Point3d startPoint = guideLine.PointAt(t1);
            // Start and end follow the order of the planes, not the direction of the guide, so
            // swapping A and B reverses the output.
            Point3d endPoint = guideLine.PointAt(t2);

            //输出
            DA.SetData(0, new Line(startPoint, endPoint));
        }

        /// <summary>
        /// 组件的全局唯一ID。唯一例外是过时组件，其ID不能更改。
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{510C4A63-B9BF-42e7-9D07-9D71290264DA}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.Line2Pl_24x24; }
        }
    }
}
