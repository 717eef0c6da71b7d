Namespace PointComponents
  ''' <summary>
  ''' 坐标蒙板
  ''' </summary>
  Public Enum CoordinateMask
    ''' <summary>
    ''' 未设置，其他分量一律保留
    ''' </summary>
    Unset = 0

    ''' <summary>
    ''' 单轴：X轴
    ''' </summary>
    X = 1

    ''' <summary>
    ''' 单轴：Y轴
    ''' </summary>
    Y = 6

    ''' <summary>
    ''' 单轴：Z轴
    ''' </summary>
    Z = 11

    ' ========== Dual Axis ==========

    ''' <summary>
    ''' 双轴：XY
    ''' </summary>
    XY = 2

    ''' <summary>
    ''' 双轴：YX
    ''' </summary>
    YX = 7

    ''' <summary>
    ''' 双轴：XZ
    ''' </summary>
    XZ = 3

    ''' <summary>
    ''' 双轴：ZX
    ''' </summary>
    ZX = 12

    ''' <summary>
    ''' 双轴：YZ
    ''' </summary>
    YZ = 8

    ''' <summary>
    ''' 双轴：ZY
    ''' </summary>
    ZY = 13

    ' ========== Tri-Axis == 6 Combinations ==========

    ' ----- Right-Hand Order -----

    ''' <summary>
    ''' 三轴：XYZ  右手系
    ''' </summary>
    XYZ = 4

    ''' <summary>
    ''' 三轴：YZX  右手系
    ''' </summary>
    YZX = 10

    ''' <summary>
    ''' 三轴：ZXY  右手系
    ''' </summary>
    ZXY = 14

    ' ----- Left-Hand Order -----

    ''' <summary>
    ''' 三轴：XZY 左手系
    ''' </summary>
    XZY = 5

    ''' <summary>
    ''' 三轴：YXZ  左手系
    ''' </summary>
    YXZ = 9

    ''' <summary>
    ''' 三轴：ZYX  左手系
    ''' </summary>
    ZYX = 15
  End Enum

  ''' <summary>
  ''' Each axis is one bit and combinations are bitwise OR, so axis order is not stored and YX
  ''' equals XY.
  ''' </summary>
  <Flags()>
  Public Enum CoordinateMaskLegacy
    ''' <summary>
    ''' None is no axis; HasFlag(None) is true for every value.
    ''' </summary>
    None = 0
    X = 1
    Y = 2
    Z = 4
    XY = X + Y
    XZ = X + Z
    YZ = Y + Z
    ''' <summary>
    ''' X + Y + Z = 7, all three bits set.
    ''' </summary>
    XYZ = X + Y + Z
  End Enum
End Namespace
