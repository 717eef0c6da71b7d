// Stand-in for the host SDK: a place on Earth by latitude and longitude in degrees, and its parameter.
using System;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    /// <summary>The value holds the longitude as X and the latitude as Y.</summary>
    public partial class GH_LonLatCoordinate : GH_Goo<Point2d>
    {
        public GH_LonLatCoordinate() { }
        public GH_LonLatCoordinate(double latitude, double longitude) : base(new Point2d(longitude, latitude)) { }
        public double Latitude => m_value.Y;
        public double Longitude => m_value.X;
        public override bool IsValid => Math.Abs(Latitude) <= 90 && Math.Abs(Longitude) <= 180;
        public override string TypeName => "Location";
        public override string TypeDescription => "A location on Earth";
        public override IGH_Goo Duplicate() => new GH_LonLatCoordinate(Latitude, Longitude);
        public override string ToString() => "Lat:" + GH_Format.FormatDouble(Latitude) + " Lon:" + GH_Format.FormatDouble(Longitude);
        /// <summary>Text gives the latitude and then the longitude: "52.4, 4.9".</summary>
        public override bool CastFrom(object source)
        {
            if (source is GH_String gs) source = gs.Value;
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || n.Length != 2) return base.CastFrom(source);
            m_value = new Point2d(n[1], n[0]);
            return true;
        }
        public override bool Write(GH_IWriter writer) { writer.SetDouble("lat", Latitude); writer.SetDouble("lon", Longitude); return true; }
        public override bool Read(GH_IReader reader) { m_value = new Point2d(reader.GetDouble("lon"), reader.GetDouble("lat")); return true; }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_LatLonLocation : GH_PersistentParam<Types.GH_LonLatCoordinate>
    {
        public Param_LatLonLocation() : base("Location", "Loc", "Contains a collection of locations on Earth", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("4e1a2f5c-6a0b-4f6e-9d51-2b7c8e3d9a10");
    }
}
