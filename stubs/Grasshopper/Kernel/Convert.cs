// Stand-in for the host SDK's conversions: wrapping plain values into the goo type that holds them.
using System;
using System.Linq;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        static Type[] _gooTypes;

        /// <summary>The goo for a value: the goo whose value type is the closest base of the value's type, else a wrapper.</summary>
        public static IGH_Goo ToGoo(object data)
        {
            if (data == null) return null;
            if (data is IGH_Goo goo) return goo;
            if (_gooTypes == null)
                _gooTypes = AppDomain.CurrentDomain.GetAssemblies().Where(a => a.GetName().Name == "Grasshopper")
                    .SelectMany(a => a.GetTypes())
                    .Where(t => !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null && ValueType(t) != null).OrderBy(t => t.Name).ToArray();
            for (var t = data.GetType(); t != null; t = t.BaseType)
            {
                foreach (var match in _gooTypes.Where(g => ValueType(g) == t))
                {
                    var result = (IGH_Goo)Activator.CreateInstance(match);
                    if (result.CastFrom(data)) return result;
                }
            }
            return new GH_ObjectWrapper(data);
        }

        /// <summary>Screen shapes snap to whole pixels.</summary>
        public static System.Drawing.Rectangle ToRectangle(System.Drawing.RectangleF rectangle) => System.Drawing.Rectangle.Round(rectangle);
        public static System.Drawing.Point ToPoint(System.Drawing.PointF point) => System.Drawing.Point.Round(point);

        /// <summary>Primary: a curve itself; secondary: what casts to a curve (lines, circles, arcs, polylines, rectangles, text).</summary>
        public static bool ToCurve(object data, ref Rhino.Geometry.Curve destination, GH_Conversion conversion)
        {
            data = data is IGH_Goo g && !(data is GH_Curve) ? g.ScriptVariable() : data;
            if (data is GH_Curve gc) data = gc.Value;
            if (data is Rhino.Geometry.Curve c ? conversion == GH_Conversion.Secondary : conversion == GH_Conversion.Primary) return false;
            var curve = GH_Curve.ToCurve(data);
            if (curve == null) return false;
            destination = curve;
            return true;
        }

        /// <summary>The freeform geometry of a value: itself, a point object for a point, a Brep for a box, or a curve for curve-like values.</summary>
        public static Rhino.Geometry.GeometryBase ToGeometryBase(object data)
        {
            if (data is IGH_Goo g) data = g.ScriptVariable();
            switch (data)
            {
                case Rhino.Geometry.GeometryBase geometry: return geometry;
                case Rhino.Geometry.Point3d p: return new Rhino.Geometry.Point(p);
                case Rhino.Geometry.Box b: return Rhino.Geometry.Brep.CreateFromBox(b);
            }
            return GH_Curve.ToCurve(data as string == null ? data : null);
        }

        /// <summary>Text as geometry: a point "x,y,z", else a curve (a line or a polyline); null when neither reads.</summary>
        internal static IGH_GeometricGoo TextToGeometry(object data)
        {
            if (data is GH_String s) data = s.Value;
            if (!(data is string)) return null;
            var point = new GH_Point();
            if (point.CastFrom(data)) return point;
            var curve = new GH_Curve();
            return curve.CastFrom(data) ? curve : null;
        }

        static Type ValueType(Type goo)
        {
            for (var t = goo; t != null; t = t.BaseType)
                if (t.IsGenericType && t.GetGenericTypeDefinition() == typeof(GH_Goo<>))
                    return t.GetGenericArguments()[0] == typeof(object) ? null : t.GetGenericArguments()[0];
            return null;
        }
    }
}
