/*
 * Fillets chosen edges of a brep. SolveInstance reads the blend type, the rail metric, the edge
 * indices and the radii. It clamps both types into range and pads the radii to one per edge. It
 * then drops pairs that can't be filleted and merges repeated edges, keeping the larger radius.
 * Only then does it call Brep.CreateFilletEdges. On any early exit or failure the input brep
 * passes through unchanged. If the fillet splits into several pieces, only the piece with the most
 * faces is output. BrepEdges is a separate static helper that filters a brep's edges with a
 * predicate.
 */
using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;

namespace FilletEdgeComponents
{
    public sealed class FilletEdgeComponent : GH_Component
    {
        public FilletEdgeComponent()
          : base("倒角边", "FilEdge", "倒角一个brep的一些边。", "曲面", "Util")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddBrepParameter("形状", "S", "要倒角的形状", GH_ParamAccess.item);
            pManager.AddIntegerParameter("混接", "B", "倒角混接类型", GH_ParamAccess.item, 0);
            pManager.AddIntegerParameter("度量", "M", "倒角度量类型", GH_ParamAccess.item, 0);

            // Edges and radii are optional. With no edges the input brep is simply passed through.
            pManager.AddIntegerParameter("边", "E", "要倒角的边索引", GH_ParamAccess.list);
            pManager.AddNumberParameter("半径", "R", "每边的倒角半径/测量", GH_ParamAccess.list);

            pManager[3].Optional = true;
            pManager[4].Optional = true;

            // The named values 0 to 2 must line up with the positions in _blends and _metrics,
            // which are indexed by these integers.
            Param_Integer bp = pManager[1] as Param_Integer;
            if (bp != null)
            {
                bp.AddNamedValue("Fillet", 0);
                bp.AddNamedValue("斜角", 1);
                bp.AddNamedValue("混接", 2);
            }

            Param_Integer mp = pManager[2] as Param_Integer;
            if (mp != null)
            {
                mp.AddNamedValue("滚球", 0);
                mp.AddNamedValue("边距离", 1);
                mp.AddNamedValue("半径距离", 2);
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddBrepParameter("结果", "B", "已倒角的Brep", GH_ParamAccess.item);
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return CurveComponents.Properties.Resources.FilletEdge_24x24;
            }
        }

        // These lists need to be in the same order as in RegisterInputParams
        private static readonly BlendType[] _blends = new BlendType[] { BlendType.Fillet, BlendType.Chamfer, BlendType.Blend };
        /// <summary>
        /// Indexed by the metric input after it has been clamped to 0 to 2.
        /// </summary>
        private static readonly RailType[] _metrics = new RailType[] { RailType.RollingBall, RailType.DistanceFromEdge, RailType.DistanceBetweenRails };

        public override Guid ComponentGuid
        {
            get { return new Guid("{4B87EB13-F87C-4FF1-AE0E-6C9F1F2AECBD}"); }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quinary; }
        }

        protected override void SolveInstance(IGH_DataAccess access)
        {
            Brep brep = null;
            int bval = 0;
            int mval = 0;

            if (!access.GetData(0, ref brep))
            { return; }

            if (!access.GetData(1, ref bval))
            { return; }

            if (!access.GetData(2, ref mval))
            { return; }

            if (brep == null)
            { return; }

            // Out-of-range values clamp to the nearest end. For example, -3 becomes 0 (fillet) and
            // 5 becomes 2 (blend), each with a warning.
            if (bval < 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "混接类型无效，假定为圆形倒角。");
                bval = 0;
            }
            else if (bval > 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "混接类型无效，假定为平滑混接。");
                bval = 2;
            }
            var btype = _blends[bval];

            if (mval < 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "度量类型无效，假定为滚球。");
                mval = 0;
            }
            else if (mval > 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "度量类型无效，假定为半径距离。");
                mval = 2;
            }
            var mtype = _metrics[mval];

            var indices = new List<int>();
            var radii = new List<double>();

            access.GetDataList(3, indices);
            access.GetDataList(4, radii);

            // Each radius pairs with an edge by position, so extra radii have no edge and the
            // whole solve is abandoned.
            if (radii.Count > indices.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "你不能指定比边索引更多的半径。");
                access.SetData(0, brep);
                return;
            }

            if (indices.Count == 0)
            {
                access.SetData(0, brep);
                return;
            }

            if (radii.Count == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "至少需要一个半径。");
                access.SetData(0, brep);
                return;
            }

            for (int i = 0; i < radii.Count; i++)
            {
                // Negative radii become zero here and are then removed by the later zero-radius
                // pass, so those edges are skipped instead of failing the fillet.
                if (radii[i] < 0.0) // Allow for zero radius
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "负圆角半径将被忽略。");
                    radii[i] = 0.0;
                }
            }

            // Pads with the last radius so the two lists stay the same length. Example: edges [4,
            // 7, 9] with radii [1, 2] become radii [1, 2, 2].
            while (radii.Count < indices.Count)
            {
                radii.Add(radii[radii.Count - 1]);
            }

            int count = brep.Edges.Count;
            // Runs backwards so that RemoveAt doesn't shift entries not yet visited. Every removal
            // hits both lists at once to keep the edges and radii paired.
            for (int i = indices.Count - 1; i >= 0; i--)
            {
                if (indices[i] < 0 || indices[i] >= count)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "边索引超过了brep的边数。");
                    indices.RemoveAt(i);
                    radii.RemoveAt(i);
                }
                else
                {
                    BrepEdge edge = brep.Edges[indices[i]];
                    EdgeAdjacency adj = edge.Valence;
                    // Only edges with Interior valence, shared by two faces, survive this pass.
                    // Naked, non-manifold and any other valence are removed.
                    if (adj == EdgeAdjacency.Naked)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "外露边不能被倒角。");
                        indices.RemoveAt(i);
                        radii.RemoveAt(i);
                    }
                    else if (adj == EdgeAdjacency.NonManifold)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "非流形边不能被倒角。");
                        indices.RemoveAt(i);
                        radii.RemoveAt(i);
                    }
                    else if (adj != EdgeAdjacency.Interior)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "非内部边不能被倒角。");
                        indices.RemoveAt(i);
                        radii.RemoveAt(i);
                    }
                }
            }

            // Zero or tiny radii, including negatives zeroed above, are dropped silently.
            for (int i = indices.Count - 1; i >= 0; i--)
            {
                if (radii[i] <= 1e-12)
                {
                    indices.RemoveAt(i);
                    radii.RemoveAt(i);
                }
            }

            // If every pair was removed, nothing is left to fillet and the input is returned.
            if (indices.Count == 0)
            {
                access.SetData(0, brep);
                return;
            }

            // Each later entry is compared with all earlier ones. On a match the earlier entry
            // keeps the larger radius and the later one is removed. Example: edges [3, 5, 3] with
            // radii [1, 2, 4] become [3, 5] with [4, 2].
            for (int i = indices.Count - 1; i > 0; i--)
            {
                for (int j = 0; j < i; j++)
                {
                    if (indices[j] == indices[i])
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "边只能被倒角一次。");
                        radii[j] = Math.Max(radii[i], radii[j]);
                        indices.RemoveAt(i);
                        radii.RemoveAt(i);
                        break;
                    }
                }
            }

            // The same list is passed as both start and end radii, so each edge gets a constant
            // radius along its length.
            var result = Brep.CreateFilletEdges(brep, indices, radii, radii,
                btype, mtype, DocumentTolerance());
            if (result == null || result.Length == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "倒角边操作失败。");
                access.SetData(0, brep);
            }
            else if (result.Length > 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "倒角边操作产生不相交的碎片。");
                // Picks the first piece with the largest face count, as the main body among
                // disjoint fragments.
                int index = -1, faces = 0;
                for (int i = 0; i < result.Length; i++)
                {
                    if (result[i].Faces.Count > faces)
                    {
                        index = i;
                        faces = result[i].Faces.Count;
                    }
                }
                access.SetData(0, result[index]);
            }
            else
            {
                access.SetData(0, result[0]);
            }
        }

        /// <summary>
        /// 使用提供的函数将Brep边分割项单独的曲线数组。结果同时给出他们在brep.Edges中的索引。
        /// </summary>
        /// <param name="brep">被分割的Brep。函数不变该Brep。</param>
        /// <param name="filter">如果边通过检查，该函数返回 <see langword="true"/>。</param>
        /// <param name="edges">筛选后的边数组。</param>
        /// <param name="indices">筛选后的边所对应的在brep.Edges中的索引。</param>
        /// <returns>筛选后的边数量。</returns>
        public static int BrepEdges(Brep brep, Func<BrepEdge, bool> filter,
            out Curve[] edges, out int[] indices)
        {
            // A null brep or filter yields empty arrays and 0, not an exception.
            if (brep == null || filter == null)
            {
                edges = new Curve[0];
                indices = new int[0];
                return 0;
            }

            // The arrays are allocated at full edge count, filled in edge order, then shrunk to
            // the number that passed.
            int count = 0, total = brep.Edges.Count;
            edges = new Curve[total];
            indices = new int[total];

            for (int i = 0; i < brep.Edges.Count; i++)
            {
                if (filter(brep.Edges[i]))
                {
                    // Stores the BrepEdge object itself, which is a Curve, not a duplicated curve.
                    edges[count] = brep.Edges[i];
                    indices[count] = i;
                    count++;
                }
            }

            Array.Resize(ref edges, count);
            Array.Resize(ref indices, count);
            return count;
        }
    }
}
