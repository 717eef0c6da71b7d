/*
 * Deforms geometry by weighted input forces. Each valid point in the space list carries a force.
 * Every morphed point moves by the average of all forces, each weighted by one over its distance
 * to the force's point. SolveInstance passes geometry through with no points, translates it with
 * exactly one, and otherwise morphs a duplicate through SpatialMorph. SpatialMorph removes invalid
 * pairs once, and MorphPoint reads only the remaining lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;

using Rhino.Geometry;


// In this file, we will implement spatial deform.

namespace SquishyXMorphs
{
    public class Component_SpatialDeform : GH_Component
    {
        public Component_SpatialDeform() : base("空间畸变", "Deform", "执行基于自订空间语法的空间畸变。", "变换", "变形") { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("语法", "S", "描述空间语法的点", GH_ParamAccess.list);
            pManager.AddVectorParameter("力", "F", "作用力(作用于空间内每个点)", GH_ParamAccess.list);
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

            if (points.Count != motion.Count)
            {
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的初始点与目标点必须等量。");
                return;
            }

            if (points.Count == 0)
            {
                DA.SetData(0, geometry);
                return;
            }

            // With a single point, every weight normalises to 1, so a plain translation by that
            // force gives the same result more cheaply.
            if (points.Count == 1)
            {
                IGH_GeometricGoo moved = geometry.DuplicateGeometry();
                Transform transform = Transform.Translation(motion[0]);
                moved = moved.Transform(transform);

                DA.SetData(0, moved);
                return;
            }

            IGH_GeometricGoo spatialMorphed = geometry.DuplicateGeometry();

            // The constructor receives the lists just read and removes invalid pairs from those
            // same list objects.
            SpatialMorph spatial = new SpatialMorph(points, motion);
            spatial.PreserveStructure = false;
            spatial.QuickPreview = false;
            spatialMorphed = spatialMorphed.Morph(spatial);

            DA.SetData(0, spatialMorphed);
        }

        protected override string HelpDescription
        {
            get { return base.HelpDescription + "在此电池内，空间由数个自由间隔的点来定义。每个点在它周围的空间影响最强烈，但影响的范围是无限的。基于空间定义中全部点的加权和组合力来畸变几何体。"; }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("66E6596F-6C8F-4ac3-99E0-0C4B7A59A7F7"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.SpatialDeform_24x24; }
        }

        public class SpatialMorph : SpaceMorph
        {
            public List<Point3d> s_space;
            public List<Vector3d> s_motion;

            public SpatialMorph(List<Point3d> space, List<Vector3d> forces)
            {
                s_space = space;
                s_motion = forces;

                // Removal runs from the end so earlier indices stay valid. Both lists lose the
                // same index, which keeps point i paired with force i. Points are filtered first,
                // then forces.
                for (int i = s_space.Count - 1; i >= 0; i--)
                {
                    if (s_space[i].IsValid == false)
                    {
                        s_space.RemoveAt(i);
                        s_motion.RemoveAt(i);
                    }
                }
                for (int i = s_space.Count - 1; i >= 0; i--)
                {
                    if (s_motion[i].IsValid == false)
                    {
                        s_space.RemoveAt(i);
                        s_motion.RemoveAt(i);
                    }
                }
            }

            public override Point3d MorphPoint(Point3d point)
            {
                double totalEffect = 0;

                Vector3d sumMotion = Vector3d.Zero;
                for (int i = 0; i < s_space.Count; i++)
                {
                    // This is the plain distance, not its square. A point within 1e-12 of a space
                    // point takes that point's force outright, which also avoids dividing by zero.
                    double sqDistance = point.DistanceTo(s_space[i]);

                    // If the point practically coincides with a space point,
                    // it simply takes that point's motion.

                    if (sqDistance < 1e-12) { return point + s_motion[i]; }

                    // For example, distances 1 and 3 with forces (3,0,0) and (0,0,0) give weights
                    // 1 and 1/3. The total is 4/3, and the weighted sum (3,0,0) times 0.75 is
                    // (2.25,0,0).
                    double force = 1 / sqDistance;

                    totalEffect += force;

                    sumMotion += s_motion[i] * force;
                }

                // The following if-statement leaves the point untouched if the total weight is zero.

                if (totalEffect == 0) { return point; }

                // The total is zero only when no pairs survived filtering, because every weight
                // here is positive.
                double multiplier = 1 / totalEffect;

                sumMotion.X *= multiplier;
                sumMotion.Y *= multiplier;
                sumMotion.Z *= multiplier;
                 
                return point + sumMotion;
            }
        }
    }
}
