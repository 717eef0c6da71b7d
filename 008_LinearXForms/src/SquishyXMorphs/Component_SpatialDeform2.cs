/*
 * Deforms geometry by weighted input forces, as in the plain spatial deform. Here the weight of
 * each force is computed by a user falloff expression in the variable x, the distance to that
 * force's point. The constructor compiles the expression once and removes invalid point and force
 * pairs. MorphPoint then evaluates the expression for every pair and returns the point moved by
 * the normalised weighted sum of forces. SolveInstance passes geometry through with no points,
 * translates it with one point, and otherwise morphs a duplicate.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Expressions;

using Rhino.Geometry;


// In this file, we will implement spatial deform, with custom defined falloff function.

namespace SquishyXMorphs
{
    public class Component_SpatialDeform2 : GH_Component
    {
        public Component_SpatialDeform2() : base("空间畸变(自订)", "Deform", "执行基于自订空间语法的空间畸变。", "变换", "变形") { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("语法", "S", "描述空间语法的点", GH_ParamAccess.list);
            pManager.AddVectorParameter("力", "F", "作用力(作用于空间内每个点)", GH_ParamAccess.list);
            // The default falloff 1.0/x gives inverse-distance weighting.
            pManager.AddTextParameter("下降", "f", "下降系数(对于'X'变量)", GH_ParamAccess.item, "1.0/x");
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
            string falloff = null;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetDataList(1, points)) { return; }
            if (!DA.GetDataList(2, motion)) { return; }
            if (!DA.GetData(3, ref falloff)) { return; }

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

            if (points.Count == 1)
            {
                IGH_GeometricGoo moved = geometry.DuplicateGeometry();
                Transform transform = Transform.Translation(motion[0]);
                moved = moved.Transform(transform);

                DA.SetData(0, moved);
                return;
            }

            IGH_GeometricGoo spatialMorphed = geometry.DuplicateGeometry();

            SpatialMorph spatial = new SpatialMorph(points, motion, falloff);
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
            get { return new Guid("331B74F1-1F1F-4f37-B253-24FCDADA29E3"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.SpatialDeformCustom_24x24; }
        }

        public class SpatialMorph : SpaceMorph
        {
            // Parser
            private GH_ExpressionParser m_parser;

            // Morph definition.
            private List<Point3d> m_space;
            private List<Vector3d> m_motion;

            /// <summary>
            /// Symbols are cached here so each evaluation in MorphPoint reuses the prepared
            /// expression. Only x changes between evaluations.
            /// </summary>
            public SpatialMorph(List<Point3d> space, List<Vector3d> forces, string falloff) : base()
            {
                // Initiate parser.
                this.m_parser = new GH_ExpressionParser(true);

                // Preprocess expression.
                this.m_parser.CacheSymbols(GH_ExpressionSyntaxWriter.RewriteAll(falloff));

                // Set morph definition.
                this.m_space = space;
                this.m_motion = forces;

                // Pairs are removed from the end in both passed lists together, so index i keeps
                // pairing point and force.
                for (int i = this.m_space.Count - 1; i >= 0; i--)
                {
                    if (this.m_space[i].IsValid == false)
                    {
                        this.m_space.RemoveAt(i);
                        this.m_motion.RemoveAt(i);
                    }
                }

                for (int i = this.m_space.Count - 1; i >= 0; i--)
                {
                    if (this.m_motion[i].IsValid == false)
                    {
                        this.m_space.RemoveAt(i);
                        this.m_motion.RemoveAt(i);
                    }
                }
            }

            public override Point3d MorphPoint(Point3d point)
            {
                double totalEffect = 0;

                Vector3d sumMotion = Vector3d.Zero;
                for (int i = 0; i < m_space.Count; i++)
                {
                    double distance = point.DistanceTo(this.m_space[i]);
                    double force = 0;

                    // Sample function with distance.
                    try
                    {
                        // x is reset before each evaluation, so the result depends only on the
                        // distance to point i. If the falloff yields positive infinity or
                        // double.MaxValue, the point takes force i outright and skips the rest.
                        this.m_parser.AddVariable("x", distance);
                        force = this.m_parser.Evaluate()._Double;
                    }

                    // A failed evaluation is treated as a very large force.

                    catch (System.Exception ex)
                    {
                        // A failed evaluation gives a weight of 1e6. The point then leans heavily
                        // towards force i without taking it outright.
                        force = 1e6;
                    }

                    // An infinite or maximal force means the point takes the motion of item i outright.

                    if (double.IsPositiveInfinity(force) || force == double.MaxValue) { return point + this.m_motion[i]; }

                    // Accumulate for normalisation.
                    totalEffect += force;

                    // Weighted motion. A zero force adds a zero offset.
                    sumMotion += this.m_motion[i] * force;
                }

                // The following if-statement leaves the point untouched if the total weight is zero.

                if (totalEffect == 0) { return point; }

                // Weights are not checked for sign. Negative values from a falloff can cancel to a
                // zero total, which leaves the point unchanged. For example, with 1.0/(x*x),
                // distances 1 and 2 and forces (4,0,0) and (0,0,0), the weights are 1 and 0.25.
                // The total is 1.25 and the motion is (4,0,0) times 0.8, or (3.2,0,0).
                double multiplier = 1 / totalEffect;

                sumMotion.X *= multiplier;
                sumMotion.Y *= multiplier;
                sumMotion.Z *= multiplier;

                return point + sumMotion;
            }
        }
    }
}
