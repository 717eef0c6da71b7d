/*
 * Moves individual control points or mesh vertices of geometry. Each input point is paired by
 * index with a motion vector. SolveInstance picks the handler from the geometry type: meshes
 * first, then single-face breps and surfaces, then anything convertible to a curve, and otherwise
 * it reports an error. Each handler checks every control point or vertex against the input points
 * in order. A match closer than 1e-10 is replaced by that point plus its motion, and an unmatched
 * one is written back unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;

using Rhino.Geometry;


// In this file, we will implement some control point deforms.

namespace SquishyXMorphs
{
    public class Component_ControlPointDeform : GH_Component
    {
        public Component_ControlPointDeform() : base("点畸变", "PDeform", "通过单独移动控制点来畸变形态", "变换", "变形") { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P", "要畸变的控制点位置", GH_ParamAccess.list);
            pManager.AddVectorParameter("运动", "M", "每个控制点的运动矢量", GH_ParamAccess.list);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已畸变的几何体", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            List<Point3d> points = new List<Point3d>();
            List<Vector3d> motion = new List<Vector3d>();

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetDataList(1, points)) { return; }
            if (!DA.GetDataList(2, motion)) { return; }

            // Points and motions pair by index, so unequal counts stop the solve with an error and
            // no output.
            if (points.Count != motion.Count)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你必须提供等量的点与运动向量");
                return;
            }

            // With no points there is nothing to match, so the geometry passes through untouched.
            if (points.Count == 0)
            {
                DA.SetData(0, geometry);
                return;
            }

            // Mesh.
            if (geometry is GH_Mesh)
            {
                // The mesh is duplicated before its vertices are edited, so the input goo keeps
                // its own mesh. A null mesh skips the edit and is still written to the output.
                Mesh mesh = (geometry as GH_Mesh).Value;

                if (mesh != null)
                {
                    mesh = mesh.DuplicateMesh();
                    this.DeformMesh(mesh, points, motion);
                }

                DA.SetData(0, mesh);
                return;
            }

            // Convert a single-faced brep to a surface.
            if (geometry is GH_Brep)
            {
                if ((geometry as GH_Brep).Value == null) { return; }
                // Only a brep with at most one face continues. It is rewrapped as a surface goo so
                // the surface branch below handles it.
                if ((geometry as GH_Brep).Value.Faces.Count > 1)
                {
                    this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "有不止一张面的Breps不能通过控制点来畸变。");
                    return;
                }

                geometry = new GH_Surface((geometry as GH_Brep).Value);
            }

            // Deform the underlying surface of the face, keeping its trims.

            if (geometry is GH_Surface)
            {
                BrepFace face = (geometry as GH_Surface).Face;
                if (face != null)
                {
                    // Its control points are edited on this NURBS copy rather than on the face
                    // itself.
                    NurbsSurface surface = face.ToNurbsSurface();
                    this.DeformSurface(surface, points, motion);

                    // Replace the surface, but preserve the trims of the original face.
                      
                    Brep surfaceBrep = Brep.CopyTrimCurves(face, surface, GH_Component.DocumentTolerance());
                    // CopyTrimCurves rebuilds a brep from the edited surface and the face's trims
                    // at document tolerance. A face whose surface is null sets no output.
                    DA.SetData(0, surfaceBrep);
                }

                return;
            }

            // Try to convert to a curve.
            Curve curve = null;
            // GH_Conversion.Both allows primary and secondary conversions, so any goo Grasshopper
            // can turn into a curve takes this path.
            if (GH_Convert.ToCurve(geometry, ref curve, GH_Conversion.Both))
            {
                NurbsCurve nurbsCurve = curve.ToNurbsCurve();
                this.DeformCurve(nurbsCurve, points, motion);

                DA.SetData(0, nurbsCurve);
                return;
            }

            this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("类型为{0}的几何体不能由控制点来畸变", geometry.TypeName));
        }

        /// <summary>
        /// Edits the curve in place. When several input points lie within 1e-10 of one control
        /// point, only the first in list order applies, because of the break.
        /// </summary>
        private void DeformCurve(NurbsCurve curve, List<Point3d> points, List<Vector3d> motion)
        {
            for (int i = 0; i < curve.Points.Count; i++)
            {
                // ControlPoint is a struct, so this is a copy. The assignment to curve.Points[i]
                // at the end is what stores the change.
                ControlPoint controlPoint = curve.Points[i];

                for (int j = 0; j < points.Count; j++)
                {
                    if (controlPoint.Location.DistanceTo(points[j]) < 1e-10)
                    {
                        controlPoint.Location = points[j] + motion[j];
                        break;
                    }
                }

                curve.Points[i] = controlPoint;
            }
        }

        private void DeformSurface(NurbsSurface surface, List<Point3d> points, List<Vector3d> motion)
        {
            for (int i = 0; i < surface.Points.CountU; i++)
            {
                for (int j = 0; j < surface.Points.CountV; j++)
                {
                    // Same matching as DeformCurve, over every (i, j) pair of the control net. The
                    // copied struct is stored back through SetControlPoint.
                    ControlPoint controlPoint = surface.Points.GetControlPoint(i, j);

                    for (int k = 0; k < points.Count; k++)
                    {
                        if (controlPoint.Location.DistanceTo(points[k]) < 1e-10)
                        {
                            controlPoint.Location = points[k] + motion[k];
                            break;
                        }
                    }

                    surface.Points.SetControlPoint(i, j, controlPoint);
                }
            }
        }

        private void DeformMesh(Mesh mesh, List<Point3d> points, List<Vector3d> motion)
        {
            for (int i = 0; i < mesh.Vertices.Count; i++)
            {
                // Mesh vertices are single precision, so the point is widened to double for
                // matching. It is narrowed again when SetVertex stores it.
                Point3d vertex = mesh.Vertices[i];

                for (int j = 0; j < points.Count; j++)
                {
                    if (vertex.DistanceTo(points[j]) < 1e-10)
                    {
                        vertex = points[j] + motion[j];
                        break;
                    }
                }

                mesh.Vertices.SetVertex(i, vertex);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.tertiary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("4DBD15C7-EBCB-4AF6-B3BD-32E80502520C"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.PointDeform_24x24; }
        }
    }
}
