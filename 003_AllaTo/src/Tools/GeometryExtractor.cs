/*
 * Turns Grasshopper inputs into Tekla geometry: data trees of boundary goo become nested point
 * lists per branch, and Rhino planes become Tekla model planes through the Geometry conversions.
 */
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

using System.Collections.Generic;

using TG = Tekla.Structures.Geometry3d;
using TM = Tekla.Structures.Model;
using RG = Rhino.Geometry;

namespace AllaTo.Tools
{
    internal static partial class GeometryExtractor
    {
        #region Boundaries
        public static IList<IList<IList<TG.Point>>> GetBoundaryPoints(GH_Structure<IGH_GeometricGoo> boundaries)
        {
            var result = new List<IList<IList<TG.Point>>>();
            foreach (var outterBranch in boundaries.Branches)
            {
                // The cast picks the per-branch overload that takes plain goo rather than
                // recursing into this one, and the result order matches the tree's branch order.
                result.Add(GetBoundaryPoints((IEnumerable<IGH_Goo>)outterBranch));
            }
            return result;
        }
       
        #endregion

        #region Planes
        public static List<TM.Plane> GetPlanes(List<GH_Plane> planes)
        {
            List<TM.Plane> result = new List<TM.Plane>();
            foreach (GH_Plane ghplane in planes)
            {
                RG.Plane rgplane = ghplane.Value;
                // Only the origin and the X and Y axes are copied; an empty input list yields an
                // empty result.
                TM.Plane plane = new TM.Plane()
                {
                    Origin = Geometry.GetTeklaPoint(rgplane.Origin),
                    AxisX = Geometry.GetTeklaVector(rgplane.XAxis),
                    AxisY = Geometry.GetTeklaVector(rgplane.YAxis),
                };
                result.Add(plane);
            }
            return result;
        }
        #endregion
    }
}
