// Stand-in for the geometry library's display: nothing is rendered; each drawing call is
// written as a line of text to the display's log, which the host example prints.
using System;
using System.Drawing;
using System.IO;
using Rhino.Geometry;

namespace Rhino.Display
{
    public partial class DisplayPipeline
    {
        public DisplayPipeline(TextWriter log) { Log = log; }
        public TextWriter Log { get; }
        protected void Record(string what) => Log.WriteLine("draw: " + what);

        public void DrawPointCloud(PointCloud cloud, int size) => Record($"point cloud of {cloud.Count} points, size {size}");
    }

    public partial class RhinoViewport { }

    public partial class DisplayMaterial
    {
        public DisplayMaterial() { }
        public DisplayMaterial(Color diffuse) { Diffuse = diffuse; }
        public Color Diffuse { get; set; }
    }
}
