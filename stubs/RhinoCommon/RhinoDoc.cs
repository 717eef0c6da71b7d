// Stand-in for the geometry library's document: one in-memory document whose object table hands out new ids.
using System;
using Rhino.DocObjects;
namespace Rhino
{
    public enum UnitSystem { None = 0, Millimeters = 2, Centimeters = 3, Meters = 4, Kilometers = 5, Mils = 7, Inches = 8, Feet = 9, Miles = 10 }

    public partial class RhinoDoc
    {
        public static RhinoDoc ActiveDoc { get; set; } = new RhinoDoc();
        public static event EventHandler<DocumentOpenEventArgs> EndOpenDocument;
        public ViewTable Views { get; } = new ViewTable();
        public DocObjects.Tables.ObjectTable Objects { get; } = new DocObjects.Tables.ObjectTable();
        public double ModelAbsoluteTolerance { get; set; } = 0.01;
        public double ModelAngleToleranceRadians { get; set; } = Math.PI / 180;
        public UnitSystem ModelUnitSystem { get; set; } = UnitSystem.Millimeters;
        public ObjectAttributes CreateDefaultAttributes() => new ObjectAttributes();
    }

    public partial class DocumentOpenEventArgs : EventArgs
    {
        public DocumentOpenEventArgs(RhinoDoc document) { Document = document; }
        public RhinoDoc Document { get; }
    }

    /// <summary>No viewports here: a redraw does nothing; the active view is one fixed top view.</summary>
    public partial class ViewTable
    {
        public void Redraw() { }
        public Display.RhinoView ActiveView { get; } = new Display.RhinoView();
    }
}

namespace Rhino.Display
{
    public partial class RhinoView
    {
        public RhinoViewport ActiveViewport { get; } = new RhinoViewport();
    }
}
