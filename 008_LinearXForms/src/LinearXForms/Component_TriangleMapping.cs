/*
 * Maps geometry from one triangle to another with an affine transform that sends each source
 * corner to the matching target corner. ToTriangle checks both input curves and turns them into
 * closed three-sided polylines. For each triangle, its first corner, the two edges leaving that
 * corner and a unit normal form a basis. The transform moves the source's first corner to the
 * world origin, re-expresses coordinates from the source basis in the target basis, then moves the
 * origin to the target's first corner. It is output first, then applied to a copy of any geometry.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


using Rhino.Geometry;


namespace LinearXForms
{
    public class Component_TriangleMapping : GH_Component
    {
        public Component_TriangleMapping()
            : base("三角形映射", "TriMap", "将几何体从一个三角形变换到另一个", "变换", "仿射")
        {
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddCurveParameter("来源", "S", "所映射自的三角形", GH_ParamAccess.item);
            pManager.AddCurveParameter("目标", "T", "所映射至的三角形", GH_ParamAccess.item);

            pManager[0].Optional = true;
        }


        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已映射的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geom = null;
            DA.GetData(0, ref geom);

            Curve source = null;
            Curve target = null;

            if (!DA.GetData(1, ref source)) return;
            if (!DA.GetData(2, ref target)) return;

            Polyline sourceTriangle = ToTriangle(source, "来源");
            if (sourceTriangle == null) { return; }

            Polyline targetTriangle = ToTriangle(target, "目标");
            if (targetTriangle == null) { return; }

            Vector3d sourceXVector = sourceTriangle[1] - sourceTriangle[0];
            Vector3d sourceYVector = sourceTriangle[2] - sourceTriangle[0];
            // The cross product supplies a third axis so the change of basis is fully
            // three-dimensional.
            Vector3d sourceZVector = Vector3d.CrossProduct(sourceXVector, sourceYVector);

            Vector3d targetXVector = targetTriangle[1] - targetTriangle[0];
            Vector3d targetYVector = targetTriangle[2] - targetTriangle[0];
            Vector3d targetZVector = Vector3d.CrossProduct(targetXVector, targetYVector);

            // Unitizing makes distances normal to the triangle carry over unchanged; left raw,
            // each normal's length grows with triangle area, and off-plane offsets would scale by
            // the area ratio.
            sourceZVector.Unitize();
            targetZVector.Unitize();

            Transform changeIntoSourceSpace = Transform.ChangeBasis(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, sourceXVector, sourceYVector, sourceZVector);
            Transform changeOutOfTargetSpace = Transform.ChangeBasis(targetXVector, targetYVector, targetZVector, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis);

            GH_Transform xform = new GH_Transform();
            xform.CompoundTransforms.Add(new Translation(Point3d.Origin - sourceTriangle[0]));
            // Matrix products apply the right factor first, so coordinates enter the source basis
            // before leaving through the target basis.
            xform.CompoundTransforms.Add(new Generic(changeOutOfTargetSpace * changeIntoSourceSpace));
            xform.CompoundTransforms.Add(new Translation(targetTriangle[0] - Point3d.Origin));

            xform.ClearCaches();

            DA.SetData(1, xform);

            if (geom == null) { return; }

            IGH_GeometricGoo altered = geom.DuplicateGeometry();
            altered = altered.Transform(xform.Value);

            DA.SetData(0, altered);
        }


        // Helper
        private Polyline ToTriangle(Curve curve, string name)
        {
            Polyline triangleLine;
            // Failure is detected below by the out value being null.
            curve.TryGetPolyline(out triangleLine);

            if (triangleLine == null)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, name + "曲线必须是一个多重直线");
                return null;
            }

            // Near-coincident vertices are merged first so a duplicated corner is not counted as
            // an extra side.
            triangleLine.CollapseShortSegments(1.490116119385e-07);

            // An open A,B,C polyline becomes A,B,C,A; a closed one already repeats its start.
            if (!triangleLine.IsClosed) { triangleLine.Add(triangleLine[0]); }

            // Exactly four points means three sides; a quad A,B,C,D,A has five points and is
            // rejected.
            if (triangleLine.Count != 4)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, name + "曲线必须是三角状多重直线");
                return null;
            }

            for (int i = 0; i < 3; i++)
            {
                // A side still shorter than this threshold after collapsing would give a zero edge
                // vector and a degenerate basis.
                if (triangleLine.SegmentAt(i).Length < 1.490116119385e-08)
                {
                    this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, name + "三角形不能有零长度的分段");
                    return null;
                }
            }

            return triangleLine;
        }


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }


        public override Guid ComponentGuid
        {
            get { return new Guid("{61D81100-C4D3-462D-8B51-D951C0AE32DB}"); }
        }


        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.TriangleMapping_24x24; }
        }
    }
}
