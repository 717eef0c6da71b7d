/*
 * Turns lists of geometry into Tekla model objects: grids, control points, point-marker columns,
 * control lines, circles, arcs, polycurves and planes, and surface treatments. Each class takes
 * its Count from one main collection, makes a blank object in NewModelObject, and fills the object
 * for index i in PreModifyObject. Most then pass the object on to the base implementation.
 * Per-index settings such as colors, line types, labels, names and fathers are read with
 * ElementAtOrLast at the same index, so those lists can be shorter than the main collection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;
using Tekla.Structures;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    internal class GridSolverInput : SolverInput<Grid>
    {
        #region Properties

        /// <summary>
        /// Each entry holds the points for one grid, so Count is the number of grids built.
        /// </summary>
        public IList<IEnumerable<Point>> PointsCollection { get; set; }

        public IList<string> LabelsX { get; set; }

        public IList<string> LabelsY { get; set; }

        public IList<string> LabelsZ { get; set; }

        /// <summary>
        /// When set, a level at Z = 0 is added before duplicates are merged, so an existing level
        /// near zero merges with it.
        /// </summary>
        public bool AddZeroLevel { get; set; }

        #endregion


        #region Base
        public override int Count
        {
            get { return PointsCollection == null ? 0 : PointsCollection.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new Grid();
        }

        protected override void PreModifyObject(int i, Grid grid)
        {
            var points = PointsCollection[i];

            // X and Y spacings are sorted, merged within tolerance and turned into gaps between
            // lines, because the grid stores spacings rather than absolute positions.
            var relativeX = GetRelativeDistances(GetDistinctDistances(points.Select(p => p.X)));
            var relativeY = GetRelativeDistances(GetDistinctDistances(points.Select(p => p.Y)));

            // Z stays absolute: levels are written as sorted, merged positions, not as gaps.
            var planesZ = points.Select(p => p.Z).ToList();
            if (AddZeroLevel)
            {
                planesZ.Add(0);
            }
            var distinctPlanesZ = GetDistinctDistances(planesZ);

            // Values are written with two decimals and a "." separator whatever the current
            // culture, e.g. 7.456 becomes "7.46", and joined with spaces.
            grid.CoordinateX = String.Join(" ", relativeX.Select(d => d.ToString("F2", _nfi)));
            grid.CoordinateY = String.Join(" ", relativeY.Select(d => d.ToString("F2", _nfi)));
            grid.CoordinateZ = String.Join(" ", distinctPlanesZ.Select(d => d.ToString("F2", _nfi)));

            // With no labels given, X lines get letters from A, one per line, and Y lines get 1,
            // 2, 3 and so on. Otherwise the label string for grid i is used.
            grid.LabelX = LabelsX == null || !LabelsX.Any() ? String.Join(" ", "ABCDEFGHIJKLMNOPQRSTUVWXYZ".Take(relativeX.Count)) : LabelsX.ElementAtOrLast(i);
            grid.LabelY = LabelsY == null || !LabelsY.Any() ? String.Join(" ", Enumerable.Range(1, relativeY.Count)) : LabelsY.ElementAtOrLast(i);
            // Default Z labels cut each level to an integer toward zero and put a plus sign on
            // positive values: 3000.5 gives "+3000", 0 gives "0" and -250.7 gives "-250".
            grid.LabelZ = LabelsZ == null || !LabelsZ.Any() ? String.Join(" ", distinctPlanesZ.Select(d => (d > 0 ? "+":"") + (int)d)) : LabelsZ.ElementAtOrLast(i);
        }

        /// <summary>
        /// Removes duplicates (items closer than <see cref="GeometryHelper.TeklaGridLevelTolerance"/>) from given collection
        /// </summary>
        private IEnumerable<double> GetDistinctDistances(IEnumerable<double> distances)
        {
            // The lambda below keeps the last accepted value in prevValue. Starting from
            // double.MinValue means the first sorted value is always kept. ToList makes this
            // stateful filter run only once.
            var prevValue = double.MinValue;
            return distances
                .Distinct()
                .OrderBy(d => d)
                .Where(d =>
                {
                    // A value is kept only if it lies more than the tolerance above the last kept
                    // value. If the tolerance is above 0.1, {0, 0.1, 5} becomes {0, 5}.
                    if (d - prevValue > GeometryHelper.TeklaGridLevelTolerance)
                    {
                        prevValue = d;
                        return true;
                    }
                    return false;
                })
                .ToList();
        }

        /// <summary>
        /// Returns a collection of relative distances between items: (absolute:{0, 10, 30} => relative:{0, 10, 20}).
        /// </summary>
        private List<double> GetRelativeDistances(IEnumerable<double> distances)
        {
            // The first result is measured from 0, so it is the absolute position of the first
            // line: {5, 12, 20} gives {5, 7, 8}.
            double prevValue = 0;
            return distances
                .Select(d =>
                {
                    var x = d - prevValue;
                    prevValue = d;
                    return x;
                })
                .ToList();
        }
        #endregion

        #region Members
        /// <summary>
        /// Shared by every PreModifyObject call on this instance so that coordinate strings use "."
        /// as the decimal separator.
        /// </summary>
        private readonly System.Globalization.NumberFormatInfo _nfi = new System.Globalization.NumberFormatInfo { NumberDecimalSeparator = "." };
        #endregion
    }


    internal class PointSolverInput : SolverInput<ControlPoint>
    {
        #region Properties
        public IList<Point> Points { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Points == null ? 0 : Points.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlPoint();
        }

        protected override void PreModifyObject(int i, ControlPoint point)
        {
            point.Point = Points[i];
            base.PreModifyObject(i, point);
        }
        #endregion
    }

    /// <summary>
    /// Marks each point with a short vertical column of the given Height.
    /// </summary>
    internal class PointBeamSolverInput : PartSolverInput<Beam>
    {
        #region Properties
        public double Height { get; set; }

        public IList<Point> Points { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Points == null ? 0 : Points.Count; }
        }

        public override ModelObject NewModelObject()
        {
            // Each marker is a column with a fixed name, material and class, centred on its axis
            // in both depth and plane.
            var beam = new Beam(Beam.BeamTypeEnum.COLUMN)
            {
                Name = "POINT",
                Material = { MaterialString = "Steel_Undefined" },
                Class = "2",
                Position =
                {
                    Depth = Position.DepthEnum.MIDDLE,
                    Plane = Position.PlaneEnum.MIDDLE
                }
            };
            return beam;
        }

        protected override void PreModifyObject(int i, Beam beam)
        {
            // The column runs straight up from the point by Height along global Z. If Height is
            // zero, the start and end points are the same.
            var vector = new Point(0, 0, Height);
            beam.StartPoint = Points[i];
            beam.EndPoint = Points[i] + vector;
            base.PreModifyObject(i, beam);
        }
        #endregion
    }


    /// <summary>
    /// Color and line-type lists for the control object kinds below. The line, circle, arc and
    /// polycurve inputs read them by index. The point and plane inputs do not use them.
    /// </summary>
    internal abstract class ControlObjectSolverInput<T> : SolverInput<T>, IControlObjectSolverInput where T : ModelObject, new()
    {
        public List<ControlObjectColorEnum> Colors { get; set; }

        public List<ControlObjectLineType> LineTypes { get; set; }
    }

    internal class ControlPointSolverInput : ControlObjectSolverInput<ControlPoint>
    {
        #region Properties
        public IList<Point> Points { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Points == null ? 0 : Points.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlPoint();
        }

        protected override void PreModifyObject(int i, ControlPoint point)
        {
            point.Point = Points[i];
            base.PreModifyObject(i, point);
        }
        #endregion
    }

    internal class ControlLineSolverInput : ControlObjectSolverInput<ControlLine>
    {
        #region Properties
        public IList<LineSegment> Lines { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Lines == null ? 0 : Lines.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlLine();
        }

        protected override void PreModifyObject(int i, ControlLine line)
        {
            line.Line = Lines[i];
            line.Color = Colors.ElementAtOrLast(i);
            line.LineType = LineTypes.ElementAtOrLast(i);
            base.PreModifyObject(i, line);
        }
        #endregion
    }

    internal class ControlCircleSolverInput : ControlObjectSolverInput<ControlCircle>
    {
        #region Properties
        public IList<GeometryHelper.TeklaCircle> Circles { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Circles == null ? 0 : Circles.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlCircle();
        }

        protected override void PreModifyObject(int i, ControlCircle circle)
        {
            // The circle is defined by three points: its centre, a point on its edge, and a point
            // along its normal.
            circle.Point1 = Circles[i].Center;
            circle.Point2 = Circles[i].PointOnCircle;
            circle.Point3 = Circles[i].PointOnNormal;
            circle.Color = Colors.ElementAtOrLast(i);
            circle.LineType = LineTypes.ElementAtOrLast(i);
            base.PreModifyObject(i, circle);
        }

        protected override bool PostInsertObject(int i, ControlCircle circle)
        {
            // Reports success no matter what the base call returns.
            base.PostInsertObject(i, circle);
            return true;
        }
        #endregion
    }

    internal class ControlArcSolverInput : ControlObjectSolverInput<ControlArc>
    {
        #region Properties
        public IList<Arc> Arcs { get; set; }
        #endregion

        #region Base
        public override int Count
        {
            get { return Arcs == null ? 0 : Arcs.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlArc();
        }

        protected override void PreModifyObject(int i, ControlArc arc)
        {
            arc.Geometry = Arcs[i];
            arc.Color = Colors.ElementAtOrLast(i);
            arc.LineType = LineTypes.ElementAtOrLast(i);
            base.PreModifyObject(i, arc);
        }
        #endregion
    }


    internal class ControlPolycurveSolverInput : ControlObjectSolverInput<ControlPolycurve>
    {
        #region Properties

        public IList<Polycurve> Polycurves { get; set; }

        #endregion

        #region Base
        public override int Count
        {
            get { return Polycurves == null ? 0 : Polycurves.Count; }
        }


        public override ModelObject NewModelObject()
        {
            return new ControlPolycurve();
        }

        protected override void PreModifyObject(int i, ControlPolycurve curve)
        {
            curve.Geometry = Polycurves[i];
            curve.Color = Colors.ElementAtOrLast(i);
            curve.LineType = LineTypes.ElementAtOrLast(i);
            base.PreModifyObject(i, curve);
        }
        #endregion
    }


    internal class ControlPlaneSolverInput : ControlObjectSolverInput<ControlPlane>
    {
        #region Properties

        public IList<Plane> Planes { get; set; }

        #endregion

        #region Base
        public override int Count
        {
            get { return Planes == null ? 0 : Planes.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new ControlPlane();
        }

        protected override void PreModifyObject(int i, ControlPlane plane)
        {
            plane.Plane = Planes[i];
            base.PreModifyObject(i, plane);
        }
        #endregion
    }


    /// <summary>
    /// Adds surface treatments to parent parts, one for each contour.
    /// </summary>
    public class SurfaceTreatmentSolverInput : SolverInput<SurfaceTreatment>
    {
        #region Properties
        public IList<Part> FatherParts { get; set; }
        public IList<Contour> ContourPointsCollection { get; set; }
        public IList<Tuple<Point, Point>> EndpointsCollection { get; set; }
        public IList<string> Names { get; set; }
        public IList<SurfaceTreatment.SurfaceTypeEnum> Types { get; set; }
        public IList<double> Thicknesses { get; set; }
        public IList<SurfaceTreatment.SurfaceColorEnum> Colors;
        #endregion

        #region Base
        public override int Count
        {
            // Zero when there are no father parts or no contours, so nothing is processed.
            // Otherwise one object is made per contour, and the fathers are reused through
            // ElementAtOrLast.
            get { return FatherParts == null || !FatherParts.Any() || ContourPointsCollection == null ? 0 : ContourPointsCollection.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new SurfaceTreatment();
        }

        protected override void PreModifyObject(int i, SurfaceTreatment surface)
        {
            // Checked before anything is changed, so a contour with fewer than three points stops
            // this object with an exception and leaves the existing surface untouched.
            if (ContourPointsCollection[i].ContourPoints.Count < 3)
            {
                throw new Exception("Too few points (" + ContourPointsCollection[i].ContourPoints.Count + ") in surface contour.");
            }

            var father = FatherParts.ElementAtOrLast(i);
            var fatherOriginal = surface.Father;
            // The null test runs first, so Identifier is never read from a missing father. The
            // surface is deleted whenever its parent changes or it has none yet.
            if (fatherOriginal == null || fatherOriginal.Identifier.ID != father.Identifier.ID) // Problem with ID if surface.Father is null
            {
                surface.Delete(); // Tekla "Move" would accidentally delete parent when moved to the same location
            }

            surface.Father = father; // If father equals null surface just moves to the first point.
            surface.Polygon = ContourPointsCollection.ElementAtOrLast(i);
            // Endpoints are optional. If none are given, the surface's start and end points are
            // left as they are.
            if (EndpointsCollection != null && EndpointsCollection.Any())
            {
                var endpoints = EndpointsCollection.ElementAtOrLast(i);
                surface.StartPoint = endpoints.Item1;
                // A missing second point, or one equal to the first, is replaced by a point 1000
                // units along global X from the start point. For example, (0,0,0) gives an end
                // point of (1000,0,0).
                surface.EndPoint = (endpoints.Item2 != null && endpoints.Item1 != endpoints.Item2) ? endpoints.Item2 : endpoints.Item1 + new Point(1000, 0, 0);
            }
            // Names, types, thicknesses and colors are read at index i without a null check, so
            // each of these lists must be set before the solver runs.
            surface.Name = Names.ElementAtOrLast(i);
            surface.Type = Types.ElementAtOrLast(i);
            surface.Thickness = Thicknesses.ElementAtOrLast(i);
            surface.Color = Colors.ElementAtOrLast(i);
            base.PreModifyObject(i, surface);
        }

        protected override bool PostModifyObject(int i, SurfaceTreatment component)
        {
            // Like the circle input, this reports success after the base call whatever that call
            // returns.
            base.PostModifyObject(i, component);
            return true;
        }
        #endregion
    }


}
