/*
 * Defines an older set of parameter descriptors. Each one is built with the five-argument
 * GH_InstanceDescription constructor and has English text. Unlike the readonly fields of the other
 * ParamInfos, these fields are static but not readonly, so any code can replace a whole
 * descriptor, not only edit its properties.
 */
using Grasshopper.Kernel;
using AllaTo.Types;

namespace AllaTo.Tools
{
    /// <summary>
    /// All parameters share the "AllaTo" category and "Basic" subcategory, so they appear together
    /// on one toolbar panel.
    /// </summary>
    public static class ParamInfos
    {
        /// <summary>
        /// The constructor arguments are, in order, name, nickname, description, category and
        /// subcategory. Swapping the last two would put the param on a tab named Basic.
        /// </summary>
        public static GH_InstanceDescription PointParam = new GH_InstanceDescription
            ("Tekla Point", "Point", "Select a Point in Tekla", "AllaTo", "Basic");

        public static GH_InstanceDescription LineParam = new GH_InstanceDescription
            ("Tekla Line", "Line", "Select a line in Tekla", "AllaTo", "Basic");

        public static GH_InstanceDescription CircleParam = new GH_InstanceDescription
            ("Tekla Circle", "Circle", "Select a circle in Tekla", "AllaTo", "Basic");

        public static GH_InstanceDescription ArcParam = new GH_InstanceDescription
            ("Tekla Arc", "Arc", "Select an arc in Tekla", "AllaTo", "Basic");

        /// <summary>
        /// PolycurveParam and PolylineParam both build their result from a set of points picked in
        /// Tekla, per their descriptions.
        /// </summary>
        public static GH_InstanceDescription PolycurveParam = new GH_InstanceDescription
            ("Tekla Polycurve", "Polycurve", "Select a set of points in Tekla to generate a polycurve", "AllaTo", "Basic");

        public static GH_InstanceDescription PolylineParam = new GH_InstanceDescription
            ("Tekla Polyline", "Polyline", "Select a set of points in Tekla to generate a polyline", "AllaTo", "Basic");

        public static GH_InstanceDescription PlaneParam = new GH_InstanceDescription
            ("Tekla Plane", "Plane", "Select a plane in Tekla", "AllaTo", "Basic");

        public static GH_InstanceDescription ModelObjectParam = new GH_InstanceDescription
            ("Tekla Model Object", "ModelObject", "Select a Part or assembly in Tekla", "AllaTo", "Basic");

        /// <summary>
        /// Per its description, it accepts a plain curve or any of the ControlLine, ControlCircle,
        /// ControlArc and ControlPolycurve types.
        /// </summary>
        public static GH_InstanceDescription CurveParam = new GH_InstanceDescription
            ("Tekla Curve", "Curve", "Select a curve in Tekla which can also be a ControlLine, ControlCircle, ControlArc or ControlPolycurve", "AllaTo", "Basic");

        /// <summary>
        /// It builds a position from a plane, a point or text.
        /// </summary>
        public static GH_InstanceDescription PositionParam = new GH_InstanceDescription
            ("Tekla Position", "Position", "Generates a position object from a plane, point, or text", "AllaTo", "Basic");
    }
}
