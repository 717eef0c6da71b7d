/*
 * Collects every brep edge related to the input points. For each point,
 * FindCoincidentBrepComponents reports the faces, edges and vertices within the document
 * tolerance. Edges hit directly are taken, plus every edge around each face that was hit. Indices
 * go into a set, so shared edges appear once. The result is output as duplicated curves and edge
 * indices, in parallel and sorted by index.
 */
using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace FilletEdgeComponents
{
    public sealed class EdgesFromFacesComponent : GH_Component
    {
        public EdgesFromFacesComponent()
          : base("边从面", "EdgesFaces", "选择勾勒某些面的全部brep边", "曲面", "Util")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddBrepParameter("Brep", "B", "用于边提取的Brep", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P", "面重合检查的点", GH_ParamAccess.list);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("边", "E", "找到的边", GH_ParamAccess.list);
            pManager.AddIntegerParameter("索引", "I", "边索引", GH_ParamAccess.list);
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.EdgesFromFaces_24x24;
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{71E99DBB-2D79-4F02-A8A6-E87A09D54F47}"); }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quinary | GH_Exposure.obscure; }
        }

        protected override void SolveInstance(IGH_DataAccess access)
        {
            Brep brep = null;
            List<Point3d> points = new List<Point3d>();

            if (!access.GetData(0, ref brep))
            { return; }

            if (!access.GetDataList(1, points))
            { return; }

            if (brep == null) { return; }
            if (points.Count == 0) { return; }

            // The set removes duplicates when several points, or several hit faces, share an edge.
            var indices = new HashSet<int>();

            foreach (Point3d point in points)
            {
                int[] faceId, edgeId, vertId;
                brep.FindCoincidentBrepComponents(point, DocumentTolerance(),
                    out faceId, out edgeId, out vertId);

                // Coincident vertices are ignored; only direct edge hits and face hits add edges.
                indices.UnionWith(edgeId);

                foreach (int f in faceId)
                {
                    BrepFace face = brep.Faces[f];
                    // A point lying on a face pulls in every edge bounding that face, not just the
                    // edge nearest the point.
                    indices.UnionWith(face.AdjacentEdges());
                }
            }

            int[] edges = new int[indices.Count];
            Curve[] curves = new Curve[indices.Count];

            int i = 0;
            foreach (int index in indices)
            {
                edges[i] = index;
                curves[i] = brep.Edges[index].DuplicateCurve();
                i++;
            }

            // Set enumeration order isn't tied to index order, so both arrays are sorted by edge
            // index together. Example: indices {7, 2, 5} come out as 2, 5, 7, with each curve
            // still next to its own index.
            Array.Sort(edges, curves);

            access.SetDataList(0, curves);
            access.SetDataList(1, edges);
        }
    }
}
