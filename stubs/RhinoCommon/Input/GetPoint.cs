// Stand-in for the geometry library's point picking: the host has no viewport to pick in, so Get ends as a cancel.
using System;
using Rhino.Display;
using Rhino.Geometry;

namespace Rhino.Input
{
    public enum GetResult { NoResult = 0, Cancel = 1, Nothing = 2, Option = 3, Number = 4, Point = 7 }
}

namespace Rhino.Input.Custom
{
    public partial class GetPointMouseEventArgs : EventArgs
    {
        public GetPointMouseEventArgs(Point3d point) { Point = point; }
        public Point3d Point { get; }
    }

    public partial class GetPointDrawEventArgs : EventArgs
    {
        public GetPointDrawEventArgs(DisplayPipeline display) { Display = display; }
        public DisplayPipeline Display { get; }
    }

    public partial class GetPoint
    {
        public string CommandPrompt { get; private set; }
        public void SetCommandPrompt(string prompt) => CommandPrompt = prompt;
        public void SetBasePoint(Point3d basePoint, bool showDistanceInStatusBar) { }
        public void AcceptNothing(bool enable) { }
        public void AddSnapPoint(Point3d point) { }
        public event EventHandler<GetPointMouseEventArgs> MouseMove;
        public event EventHandler<GetPointDrawEventArgs> DynamicDraw;
        public GetResult Get() => GetResult.Cancel;
    }
}
