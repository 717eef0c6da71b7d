/*
 * A Grasshopper component that picks the edges of a brep that lie within a tolerance of enough of
 * the input points. SolveInstance reads the inputs and clamps valence and tolerance to usable
 * values. It then tests every edge against every point through EdgePoint. Edges that reach the
 * valence are output as three parallel lists: a duplicated curve, the edge's index, and a
 * comma-joined list of the indices of the points that hit it.
 */
using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using GH_IO.Serialization;
using Rhino.Geometry;
using CurveComponents;

namespace FilletEdgeComponents
{
    public sealed class EdgesByPointsComponent : GH_Component
    {
        public EdgesByPointsComponent()
          : base("边从点", "EdgesPt", "基于重合的点选择brep边", "曲面", "Util")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P", "重合检查的点", GH_ParamAccess.list);
            // Valence defaults to 1, so one coincident point is enough to select an edge.
            pManager.AddIntegerParameter("价位", "V", "每边的点最小量", GH_ParamAccess.item, 1);
            pManager.AddNumberParameter("公差", "T", "(可选)重合公差。", GH_ParamAccess.item);
            // With tolerance left empty, GetData fails in SolveInstance and the document tolerance
            // is used instead.
            pManager[3].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("边", "E", "找到的边", GH_ParamAccess.list);
            pManager.AddIntegerParameter("索引", "I", "边索引", GH_ParamAccess.list);
            pManager.AddTextParameter("映射", "M", "每边的点映射", GH_ParamAccess.list);
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.EdgesByPoint_24x24;
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{73269F6A-9645-4638-8D5E-88064DD289BD}"); }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quinary; }
        }

        protected override void SolveInstance(IGH_DataAccess access)
        {
            Brep brep = null;
            List<Point3d> points = new List<Point3d>();
            int valence = 0;
            double tolerance = 0.0;

            if (!access.GetData(0, ref brep))
            { return; }

            if (!access.GetDataList(1, points))
            { return; }

            if (!access.GetData(2, ref valence))
            { return; }

            if (!access.GetData(3, ref tolerance))
            { tolerance = DocumentTolerance(); }

            if (brep == null) { return; }
            if (points.Count == 0) { return; }

            // Zero or negative valence would select every edge, even those with no points, so it
            // is raised to 1 with a remark.
            if (valence <= 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "化必须是严格正数。");
                valence = 1;
            }

            // Tolerance is floored at a tiny positive value, so a zero or negative input still
            // means "practically on the edge".
            if (tolerance < 1e-12) { tolerance = 1e-12; }

            int edgecount = brep.Edges.Count;
            var result_indices = new List<int>();
            var result_edges = new List<Curve>();
            var result_pointmap = new List<string>();

            // Cost is edges times points, because every point is tested against every edge with no
            // spatial filtering.
            for (int i = 0; i < edgecount; i++)
            {
                BrepEdge edge = brep.Edges[i];
                List<int> pointmap = new List<int>();

                for (int j = 0; j < points.Count; j++)
                { if (EdgePoint(edge, points[j], tolerance)) pointmap.Add(j); }

                // Example: with valence 2, an edge hit by points 0 and 3 is kept and its map entry
                // is "0,3". An edge hit only by point 0 is dropped.
                if (pointmap.Count >= valence)
                {
                    result_edges.Add(edge.DuplicateCurve());
                    // All three outputs get an entry in the same step, so item k of each list
                    // describes the same edge.
                    result_indices.Add(edge.EdgeIndex);
                    result_pointmap.Add(string.Join(",", pointmap));
                }
            }

            access.SetDataList(0, result_edges);
            access.SetDataList(1, result_indices);
            access.SetDataList(2, result_pointmap);
        }

        /// <summary>
        /// Projects the point onto the edge and compares the projection distance with the
        /// tolerance. It returns false if the projection itself fails.
        /// </summary>
        private static bool EdgePoint(Curve edge, Point3d point, double tolerance)
        {
            double t;

            if (!edge.ClosestPoint(point, out t))
            { return false; }

            // ClosestPoint returns only a curve parameter, so the point on the curve is evaluated
            // from it to measure the distance.
            Point3d ratPoint = edge.PointAt(t);

            return (ratPoint.DistanceTo(point) <= tolerance);
        }
    }
}
