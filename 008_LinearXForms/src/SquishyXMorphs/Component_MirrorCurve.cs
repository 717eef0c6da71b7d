using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;

using Rhino.Geometry;


// In this file, we will implement a curve mirror deform.
// The mirror either stays constrained within the curve domain, or
// follows the curve tangent beyond its domain limits.

namespace SquishyXMorphs
{
    public class Component_MirrorCurve : GH_Component
    {
        public Component_MirrorCurve() : base("曲线镜像", "Mirror", "在自由变形曲线上镜像几何体。", "变换", "变形") { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要镜像的几何体", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线", "C", "镜像曲线", GH_ParamAccess.item);
            pManager.AddBooleanParameter("切线", "T", "镜像切线(若true，镜像行为扩展到曲线末端外)", GH_ParamAccess.item, true);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Curve mirror = null;
            bool tangent = true;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref mirror)) { return; }
            if (!DA.GetData(2, ref tangent)) { return; }

            CurveMirrorSpaceMorph spatial = new CurveMirrorSpaceMorph(mirror, tangent);
            spatial.PreserveStructure = false;
            spatial.QuickPreview = false;

            // Morph a duplicate so the input geometry is left unchanged.
            IGH_GeometricGoo mirrored = geometry.DuplicateGeometry();
            mirrored = mirrored.Morph(spatial);

            DA.SetData(0, mirrored);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("9C9F8219-AE88-4d29-BA1B-3433ED713639"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.CurveMirror_24x24; }
        }

        /// <summary>
        /// Reflects each point through a base point (2*base - point), a point reflection rather
        /// than a reflection across a plane. Example: base (1,0,0) and input (1,2,0) give (1,-2,0).
        /// </summary>
        public class CurveMirrorSpaceMorph : SpaceMorph
        {
            protected Curve m_mirror;
            protected bool m_tangent;

            public CurveMirrorSpaceMorph(Curve mirror, bool tangent)
            {
                if (mirror == null)
                    throw new ArgumentNullException("作为镜像的物件不能是一个空值参考");

                this.m_mirror = mirror;
                this.m_tangent = tangent;
            }

            public override Point3d MorphPoint(Point3d point)
            {
                double t = 0;
                // If no closest point is found, the point is returned unmoved rather than failing
                // the whole morph.
                if (!m_mirror.ClosestPoint(point, out t))
                    return point;

                // Get mirror base point.
                Point3d mirrorPoint = m_mirror.PointAt(t);

                // In tangent mode the base point is taken on the tangent line at the closest curve
                // parameter instead of on the curve itself.
                if (m_tangent)
                {
                    // Build an unbounded line along the tangent, so the mirror
                    // extends beyond the curve ends.
                    Vector3d mirrorTangent = m_mirror.TangentAt(t);
                    // The projection below uses the unbounded line (false), so for points past a
                    // curve end the base point slides beyond the end along the end tangent. For
                    // interior points it is the foot on the local tangent, which can differ
                    // slightly from the curve point.
                    Line tangentLine = new Line(mirrorPoint, mirrorPoint + mirrorTangent);

                    // Base mirror point is reassigned;
                    mirrorPoint = tangentLine.ClosestPoint(point, false);

                    // Mirror the point through the base point.
                    return (mirrorPoint + (mirrorPoint - point));
                }
                else
                    // Mirror the point through the base point on the curve.
                    return (mirrorPoint + (mirrorPoint - point));
            }
        }
    }
}
