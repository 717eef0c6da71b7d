/*
 * Gives extension-method forms of static helpers in GeometryHelper, EnumHelpers,
 * GeometryRhino2Tekla, GeometryTekla2Rhino and ComponentHelper, so callers can write
 * point.GetRhinoPoint() and the like. Each method passes its arguments unchanged to the helper of
 * the same name and returns that helper's result. Behaviour on null or invalid input is therefore
 * the helper's. The Point alias makes Point mean the Tekla point throughout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using AllaTo.Tools;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo
{
    /// <summary>
    /// Extension forms of the part's conversions and helpers, as the files call them.
    /// </summary>
    internal static class ExtensionForms
    {
        /// <summary>
        /// Point is the Tekla point here, so the first two extend Tekla points and GetTeklaPoint
        /// converts back from a Rhino Point3d.
        /// </summary>
        public static Point3d GetRhinoPoint(this Point point) => GeometryHelper.GetRhinoPoint(point);
        public static Vector3d GetRhinoVector(this Point point) => GeometryHelper.GetRhinoVector(point);
        public static Point GetTeklaPoint(this Point3d point) => GeometryHelper.GetTeklaPoint(point);
        public static Line GetRhinoLine(this LineSegment line) => GeometryHelper.GetRhinoLine(line);
        /// <summary>
        /// Plane and Arc exist in both libraries, hence the full names: a Tekla model plane or arc
        /// goes in and a Rhino one comes out.
        /// </summary>
        public static Rhino.Geometry.Plane GetRhinoPlane(this Tekla.Structures.Model.Plane plane) => GeometryHelper.GetRhinoPlane(plane);
        public static Rhino.Geometry.Arc GetRhinoArc(this Tekla.Structures.Geometry3d.Arc arc) => GeometryHelper.GetRhinoArc(arc);
        public static Circle GetRhinoCircle(this ControlCircle circle) => GeometryHelper.GetRhinoCircle(circle);
        public static PolyCurve GetRhinoPolyCurve(this Polycurve curve) => GeometryHelper.GetRhinoPolyCurve(curve);

        /// <summary>
        /// The struct and IConvertible constraints are those of the helper; the nullable result
        /// lets the helper report a value it can't convert.
        /// </summary>
        public static TEnum? ObjectToEnumValue<TEnum>(this object value) where TEnum : struct, IConvertible => EnumHelpers.ObjectToEnumValue<TEnum>(value);
        public static string ToTitleCase(this string text) => EnumHelpers.ToTitleCase(text);
        public static string ToTitleCase<TEnum>(this TEnum value) where TEnum : struct, Enum => EnumHelpers.ToTitleCase(value);

        /// <summary>
        /// Extends the whole sequence of Grasshopper geometry, so a list of boundaries converts to
        /// Tekla polygons in one call.
        /// </summary>
        public static IList<Polygon> GetPolygons(this IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops, int maxVertexCount, bool circlesAsFullPolygons) =>
            GeometryRhino2Tekla.GetPolygons(boundaries, openLoops, maxVertexCount, circlesAsFullPolygons);

        public static Mesh GetMesh(this Tekla.Structures.Model.Brep item, bool includeComponents) => GeometryTekla2Rhino.GetMesh(item, includeComponents);
        public static List<Mesh> GetMeshes(this ModelObject obj, bool splitComponents, bool recursive) => GeometryTekla2Rhino.GetMeshes(obj, splitComponents, recursive);
        public static PolylineCurve GetPolylineCurve(this List<Point> points) => GeometryTekla2Rhino.GetPolylineCurve(points);

        /// <summary>
        /// These go through the catalog lookup, so each call walks the catalog's component items.
        /// </summary>
        public static string GetComponentString(this BaseComponent component) => Catalog.ComponentHelper.GetComponentString(component);
        public static string GetComponentDescription(this BaseComponent component) => Catalog.ComponentHelper.GetComponentDescription(component);
        public static string GetComponentItemString(this ComponentItem item) => Catalog.ComponentHelper.GetComponentItemString(item);
    }
}
