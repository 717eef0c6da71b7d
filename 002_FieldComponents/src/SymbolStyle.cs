/*
 * Symbol styles whose integer values are cast straight to PointStyle when drawn, so each number
 * chooses the marker.
 */
using Rhino.Display;
using Rhino.Geometry;

namespace FieldComponents
{
  public enum SymbolStyle
  {
    正方形_空心 = 0,
    正方形_实心 = 1,
    正方形_十字 = 2,
    圆形_空心 = 4,
    圆形_实心 = 5,
    圆形_十字 = 6,
    /// <summary>
    /// Declaration order doesn't matter here, only the assigned value.
    /// </summary>
    十字 = 3,
    三角 = 7,
    心形 = 8,
    V形 = 9,
    三叶草 = 10,
    标签 = 11,
    星号 = 12,
    图钉 = 13,
    箭头_尾部 = 14,
    箭头_尖端 = 15,
  }
}
