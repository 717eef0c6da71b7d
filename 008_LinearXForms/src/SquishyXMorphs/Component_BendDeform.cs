/*
 * Bends geometry onto an arc. The straight segment that leaves the arc start along its start
 * tangent, with the arc's length, is the unbent reference. SolveInstance either queues Compute on
 * a task during the pre-solve pass, or reads that task's result and falls back to a synchronous
 * Compute when none exists. BendMorph projects each point onto the segment: points before its
 * start stay put, points past its end move rigidly with the arc end, and points in between are
 * turned and carried onto the arc.
 */
using System;
using System.Threading.Tasks;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;

using Rhino.Geometry;


// In this file, we will implement a bend arc deform.

namespace SquishyXMorphs
{
    public class Component_BendDeform : GH_TaskCapableComponent<IGH_GeometricGoo>
    {
        public Component_BendDeform() : base("弯曲畸变", "弯曲", "通过弯曲它来畸变形态", "变换", "变形") { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
            pManager.AddArcParameter("弯曲圆弧", "B", "弯曲圆弧段", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已畸变的几何体", GH_ParamAccess.item);
        }

        /// <summary>
        /// Returns null for missing geometry, an invalid arc or a radius below 1e-8, and the caller
        /// then sets no output. It runs both on worker tasks and on the solver thread.
        /// </summary>
        private IGH_GeometricGoo Compute(IGH_GeometricGoo geometry, Arc arc)
        {
            if (geometry == null) { return null; }
            if (arc.IsValid == false) { return null; }

            if (arc.Radius < 1e-8)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "弯曲圆弧段太短");
                return null;
            }

            // PreserveStructure false lets the morph change more than the control points, so the
            // result can be refined to follow the bend.
            BendMorph bendMorph = new BendMorph(arc) 
            { 
                PreserveStructure = false, 
                QuickPreview = false 
            };

            return geometry.Morph(bendMorph);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Async computation.
            if (this.InPreSolve)
            {
                Arc arc = Arc.Unset;
                IGH_GeometricGoo geometry = null;

                DA.GetData(0, ref geometry);
                // A missing arc nulls the geometry instead of returning. A task is still queued
                // for this iteration, and its Compute returns null.
                if (!DA.GetData(1, ref arc)) { geometry = null; }
                // The task morphs its own copy, so the input goo is never modified.
                geometry = geometry?.DuplicateGeometry();

                Task<IGH_GeometricGoo> task = Task.Run(() => Compute(geometry, arc), CancelToken);
                this.TaskList.Add(task);
                return;
            }

            IGH_GeometricGoo geoOut;
            // GetSolveResults returns false when no task result exists for this iteration. In that
            // case the inputs are read again and Compute runs here.
            if (!base.GetSolveResults(DA, out geoOut))
            {
                // No task result is available, compute synchronously.
                Arc arc = Arc.Unset;
                IGH_GeometricGoo geometry = null;
                if (!DA.GetData(0, ref geometry)) { return; }
                if (!DA.GetData(1, ref arc)) { return; }

                // We work on a duplicate geometry.
                geometry = geometry.DuplicateGeometry();
                geoOut = Compute(geometry, arc);
            }

            // Set output data.
            if (geoOut != null)
                DA.SetData(0, geoOut);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("539F5564-4FC0-4FC1-A7D3-B802FA2EF072"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.BendMorph_24x24; }
        }

        public class BendMorph : SpaceMorph
        {
            // Tangent vectors.
            private readonly Vector3d T0;
            private readonly Vector3d T1;

            // Arc length.
            private readonly double length;

            // Points.
            private readonly Point3d A, B, C, K, L, M;

            // Some precomputed stuff.
            private readonly Arc arc;
            private readonly Line AK, AB, BL, CM;
            private readonly Transform transform;

            public BendMorph(Arc bendingArc)
            {
                // Compute shared constants.
                this.arc = bendingArc;
                this.T0 = arc.TangentAt(arc.StartAngle);
                this.T1 = arc.TangentAt(arc.EndAngle);
                this.length = arc.Length;

                // Generate construction points.
                this.A = arc.StartPoint;
                // B lies one arc length from A along T0, so AB matches the arc it will be bent
                // onto. A quarter arc of radius 2 gives AB about 3.14 long.
                this.B = A + (T0 * length);
                this.C = arc.EndPoint;
                this.K = A - T0;
                this.L = B + T0;
                this.M = C + T1;

                
                // Generate some lines once.
                this.AK = new Line(A, K);
                this.AB = new Line(A, B);
                this.BL = new Line(B, L);
                this.CM = new Line(C, M);

                // Transform.
                Transform rot = Transform.Rotation(Vector3d.VectorAngle(this.T0, this.T1, arc.Plane), this.arc.Plane.ZAxis, this.B);
                Transform tra = Transform.Translation(this.C - this.B);
                // This is the rigid motion for points past B. It rotates about B by the signed
                // in-plane angle from T0 to T1, then moves B onto C. In tra * rot the rotation
                // acts first, and for a quarter arc it turns 90 degrees.
                this.transform = tra * rot;
            }

            public override Point3d MorphPoint(Point3d point)
            {
                // The line parameter is unbounded: 0 at A, 1 at B, negative before A and above 1
                // past B. Its value picks one of the three cases below.
                double t = this.AB.ClosestParameter(point);

                // Points before the arc start stay in place.
                if (t <= 0)
                {
                    return point;
                }

                if (t >= 1)
                {
                    point.Transform(this.transform);
                    return point;
                }

                point.Transform(this.BendTransform(t));
                return point;

            }

            /// <summary>
            /// The point bp at fraction t along AB maps to the arc point at the same fraction of
            /// the angle domain. Space around it turns by the angle from AB to the arc tangent
            /// there. For a quarter arc and t 0.5, p is the arc midpoint and the turn is 45
            /// degrees.
            /// </summary>
            private Transform BendTransform(double t)
            {
                // Base point on the straight segment at parameter t.
                Point3d bp = this.AB.PointAt(t);

                // Corresponding point on the arc.
                Point3d p = this.arc.PointAt(this.arc.AngleDomain.ParameterAt(t));

                // Orientation.
                Vector3d v = this.B - this.A;
                Vector3d w = this.arc.TangentAt(this.arc.AngleDomain.ParameterAt(t));
                double angle = Vector3d.VectorAngle(v, w, this.arc.Plane);

                // Rotation about the base point.
                Transform rotationTransform = Transform.Rotation(angle, this.arc.Plane.ZAxis, bp);

                // Translation onto the arc.
                Transform translationTransform = Transform.Translation(p - bp);

                // The rotation about bp applies first, then the translation moves bp onto the arc,
                // so points lying on AB land exactly on the arc.
                return translationTransform * rotationTransform;
            }
        }
    }
}
