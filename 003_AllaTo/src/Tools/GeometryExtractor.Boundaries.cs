/*
 * Converts input geometry into lists of model points. Each line, arc, circle, rectangle or curve
 * becomes its own vertex list through the Geometry helpers. Loose points are gathered into one
 * list that goes last. Goo of any other type is skipped.
 */
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;
using TG = Tekla.Structures.Geometry3d;

namespace AllaTo.Tools
{
    internal static partial class GeometryExtractor
    {
        /// <summary>One point list per line, arc, circle, rectangle or curve, unscaled; points given one by one make one list.</summary>
        public static IList<IList<TG.Point>> GetBoundaryPoints(IEnumerable<IGH_Goo> boundaries)
        {
            var result = new List<IList<TG.Point>>();
            var points = new List<TG.Point>();
            foreach (var goo in boundaries)
            {
                switch (goo)
                {
                    case GH_Point p: points.Add(Geometry.GetTeklaPoint(p.Value)); break;
                    case GH_Line l: result.Add(Geometry.GetLineVertices(l.Value)); break;
                    case GH_Arc a: result.Add(Geometry.GetArcVertices(a.Value)); break;
                    case GH_Circle c: result.Add(Geometry.GetCircleVertices(c.Value)); break;
                    case GH_Rectangle r: result.Add(Geometry.GetRectangleVertices(r.Value)); break;
                    case GH_Curve cv: result.Add(Geometry.GetCurveVertices(cv.Value)); break;
                }
            }
            // The loose-point list is added only when at least one point was given, so an input of
            // shapes alone adds no empty list.
            if (points.Count > 0) result.Add(points);
            return result;
        }
    }
}
