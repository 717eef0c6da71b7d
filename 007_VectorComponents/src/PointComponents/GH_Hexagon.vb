Imports System
Imports Rhino.Geometry

Namespace PointComponents


''' <summary>
''' General purpose Hexagon class used for Hexagon-related components.
''' </summary>
Public Class GH_Hexagon
  ' Corner coordinate list.
  Protected m_C(5) As Point3d
  ' Multiplicative constants.
  Protected Shared cos_pi() As Double = {System.Math.Cos(0.0), System.Math.Cos(1.0471975511965976), System.Math.Cos(2.0943951023931953), System.Math.Cos(3.141592653589793), System.Math.Cos(4.1887902047863905), System.Math.Cos(5.235987755982989)}
  ''' <summary>
  ''' These tables hold cosines and sines at k * 60 degrees, k = 0..5; the _05 tables start at 90
  ''' degrees instead of 0.
  ''' </summary>
  Protected Shared sin_pi() As Double = {System.Math.Sin(0.0), System.Math.Sin(1.0471975511965976), System.Math.Sin(2.0943951023931953), System.Math.Sin(3.141592653589793), System.Math.Sin(4.1887902047863905), System.Math.Sin(5.235987755982989)}
  Protected Shared cos_pi_05() As Double = {System.Math.Cos(1.5707963267948966), System.Math.Cos(2.617993877991494), System.Math.Cos(3.6651914291880914), System.Math.Cos(4.71238898038469), System.Math.Cos(5.759586531581287), System.Math.Cos(6.806784082777886)}
  Protected Shared sin_pi_05() As Double = {System.Math.Sin(1.5707963267948966), System.Math.Sin(2.617993877991494), System.Math.Sin(3.6651914291880914), System.Math.Sin(4.71238898038469), System.Math.Sin(5.759586531581287), System.Math.Sin(6.806784082777886)}

  ''' <summary>
  ''' Default constructor, initializes all corner points to 0.
  ''' </summary>
  Public Sub New()
    For i As Integer = 0 To m_C.Length - 1
      m_C(i) = New Point3d(0, 0, 0)
    Next
  End Sub
  ''' <summary>
  ''' Horizontal hexagon.
  ''' Hexagon sides are parallel with the X-axis of BasePlane.
  ''' </summary>
  ''' <param name="pBase">Base plane of hexagon.</param>
  ''' <param name="pCenter">Center on base plane, with an X-coordinate parallel to the base plane X-axis.</param>
  ''' <param name="dRadius">Radius or length of triangle sides.</param>
  Public Sub HorizontalHexagon(ByVal pBase As Plane, ByVal pCenter As Point3d, ByVal dRadius As Double)
    ' Corners at 0, 60, ... 300 degrees, so corners 0 and 3 lie on the X axis and edges 1-2 and
    ' 4-5 run parallel to it. Radius 2 at the origin gives corner 1 at (1, 1.732). pCenter.Z is
    ' ignored.
    For i As Integer = 0 To 5
      m_C(i) = pBase.PointAt( _
       pCenter.X + dRadius * cos_pi(i), _
       pCenter.Y + dRadius * sin_pi(i))
    Next
  End Sub
  ''' <summary>
  ''' Vertical hexagon.
  ''' There is one hexagon corner at (pCenter.X, pCenter.Y + Radius) in pBase coordinates.
  ''' </summary>
  ''' <param name="pBase">Base plane of hexagon.</param>
  ''' <param name="pCenter">Center of hexagon.</param>
  ''' <param name="dRadius">Radius or length of triangle sides.</param>
  Public Sub VerticalHexagon(ByVal pBase As Plane, ByVal pCenter As Point3d, ByVal dRadius As Double)
    ' Corners at 90, 150, ... 30 degrees; corner 0 is straight above the center.
    For i As Integer = 0 To 5
      m_C(i) = pBase.PointAt( _
       pCenter.X + dRadius * cos_pi_05(i), _
       pCenter.Y + dRadius * sin_pi_05(i))
    Next
  End Sub
  ''' <summary>
  ''' The six hexagon corners.
  ''' </summary>
  Default Public Property Corner(index As Integer) As Point3d
    Get
      ' Valid indices are 0..5; any other index throws.
      Return m_C(index)
    End Get
    Set(value As Point3d)
      m_C(index) = value
    End Set
  End Property
  ''' <summary>
  ''' The six hexagon edges.
  ''' </summary>
  Public ReadOnly Property Edge(index As Integer) As Line
    Get
      ' Edge 5 closes the loop back to corner 0.
      If index = 5 Then
        Return New Line(m_C(5), m_C(0))
      End If
      Return New Line(m_C(index), m_C(index + 1))
    End Get
  End Property
  ''' <summary>
  ''' A polyline hexagon.
  ''' </summary>
  Public Function Hexagon() As Polyline
    Dim pgon As Polyline = New Polyline(7)
    For i As Integer = 0 To 5
      pgon.Add(m_C(i))
    Next
    ' Repeating the first corner closes the polyline, giving 7 points.
    pgon.Add(pgon.First)
    Return pgon
  End Function
  ''' <summary>
  ''' Gets the base plane of the hexagon.
  ''' </summary>
  Public Function BasePlane() As Plane
    Dim C As Point3d
    Dim Xo As Point3d
    Dim Yo As Point3d

    Xo = Interpolate(0, 3, 0.5)     '/= Hexagon origin
    C = m_C(0)                      '/= Point parallel to Xo
    Yo = Interpolate(1, 2, 0.5)     '/= Point parallel to Yo

    ' The origin is the midpoint of corners 0 and 3, the center; the X axis points at corner 0,
    ' and the plane passes through the midpoint of edge 1-2.
    Return New Plane(Xo, C, Yo)
  End Function
  ''' <summary>
  ''' Divides the hexagon edges into equal segments.
  ''' The points are organized in a counter-clockwise order.
  ''' </summary>
  ''' <param name="SegmentCount">Number of segments to divide each edge in.</param>
  ''' <returns>A list of points on the hexagon edges.</returns>
  Public Function Divide(SegmentCount As Integer) As List(Of Point3d)
    Dim Points As List(Of Point3d) = New List(Of Point3d)((SegmentCount - 1) * 6)

    '/= Divide points: p0, p1, p2...
    Dim [step] As Double = 1 / SegmentCount
    For i As Integer = 0 To 5
      ' Each edge contributes points from its start corner; its end corner comes as the start of
      ' the next edge, so no corner repeats.
      Dim j As Integer = ((i + 1) Mod 6)
      ' The upper bound stops below t = 1 despite floating-point drift in t. SegmentCount 3 gives
      ' t = 0, 1/3, 2/3 on each edge: 18 points in all.
      For t As Double = 0 To 1 - (0.5 * [step]) Step [step]
        Points.Add(Interpolate(i, j, t))
      Next
    Next i
    Return Points
  End Function
  ''' <summary>
  ''' Interpolates linearly between two corners of the hexagon.
  ''' </summary>
  ''' <param name="i0">Interpolation start.</param>
  ''' <param name="i1">interpolation end.</param>
  ''' <param name="f">Interpolation factor.</param>
  ''' <returns>A point interpolated between the two corners m_c[i0], m_c[i1].</returns>
  Protected Function Interpolate(i0 As Integer, i1 As Integer, f As Double) As Point3d
    ' f = 0 gives corner i0 and f = 1 gives i1; values outside 0..1 extrapolate along the line.
    Return New Point3d( _
     m_C(i0).X + f * (m_C(i1).X - m_C(i0).X), _
     m_C(i0).Y + f * (m_C(i1).Y - m_C(i0).Y), _
     m_C(i0).Z + f * (m_C(i1).Z - m_C(i0).Z))
  End Function
End Class
End Namespace
