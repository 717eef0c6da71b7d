// Stand-in for the geometry library: the point symbol styles a display draws (values as the symbol display part numbers them).
namespace Rhino.Display
{
    public enum PointStyle
    {
        SquareHollow = 0, SquareSolid = 1, SquareCross = 2, Cross = 3, CircleHollow = 4, CircleSolid = 5, CircleCross = 6,
        Triangle = 7, Heart = 8, Chevron = 9, Clover = 10, Tag = 11, Asterisk = 12, Pin = 13, ArrowTail = 14, ArrowTip = 15, X = 16,
    }
}
