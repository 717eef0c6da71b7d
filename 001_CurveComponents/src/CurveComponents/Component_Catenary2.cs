/*
 * Reads two points, a list of segment lengths with a matching list of weights per unit length, and
 * a gravity direction, then checks them. Invalid points or gravity and empty lists end the solve
 * silently, while lists of different lengths end it with an error.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Rhino.Geometry;
using Grasshopper.Kernel;

namespace CurveComponents
{
    public class Component_Catenary2 : GH_Component
    {
        public Component_Catenary2()
          : base("悬链线 扩展", "CatEx",
              "在两点间创建一个可变悬链线。",
              "曲线", "Spline")
        { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点A", "A", "悬链线的起点", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "悬链线的终点", GH_ParamAccess.item);
            // List access: each entry is the length of one segment, paired by index with the
            // weight at the same position in W.
            pManager.AddNumberParameter("长度", "L", "悬链长度分段长度", GH_ParamAccess.list);
            pManager.AddNumberParameter("权重", "W", "悬链分段的权重(每个长度单位)", GH_ParamAccess.list);
            pManager.AddVectorParameter("重力", "G", "重力方向", GH_ParamAccess.item, -Vector3d.ZAxis);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("悬链线", "C", "悬链", GH_ParamAccess.item);
            pManager.AddCurveParameter("分段", "S", "悬链线分段", GH_ParamAccess.list);
        }

        public override GH_Exposure Exposure
        {
            // The hidden flag keeps the component off the toolbar.
            get { return GH_Exposure.hidden | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{769F9064-17F5-4C4A-921F-C3A0EE05BA3A}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            // Reuses the icon of the single-length catenary component.
            get { return CurveComponents.Properties.Resources.Catenary_24x24; }
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d A = Point3d.Unset;
            Point3d B = Point3d.Unset;
            List<double> lengths = new List<double>();
            List<double> weights = new List<double>();
            Vector3d G = Vector3d.Unset;

            if (!DA.GetData(0, ref A)) return;
            if (!DA.GetData(1, ref B)) return;
            if (!DA.GetDataList(2, lengths)) return;
            if (!DA.GetDataList(3, weights)) return;
            if (!DA.GetData(4, ref G)) return;

            if (!A.IsValid) return;
            if (!B.IsValid) return;
            if (!G.IsValid) return;
            if (lengths.Count == 0) return;
            if (weights.Count == 0) return;
            // For example, three lengths with two weights are rejected, since each segment needs
            // one of each.
            if (lengths.Count != weights.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "此电池需要等量的分段长度和分段权重");
                return;
            }
        }
    }
}
