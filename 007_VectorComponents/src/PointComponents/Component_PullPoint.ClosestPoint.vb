Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace PointComponents

  ' The other halves of the pull-point components: the closest point on one geometry.
  Friend Module PullGeometry
    ''' <summary>
    ''' The point of the geometry closest to pt, or Unset for no geometry or a kind that has no
    ''' closest point.
    ''' </summary>
    Friend Function ClosestPointOn(pt As Point3d, geometry As IGH_GeometricGoo) As Point3d
      If geometry Is Nothing OrElse Not geometry.IsValid Then Return Point3d.Unset
      If TypeOf geometry Is GH_Point Then Return DirectCast(geometry, GH_Point).Value
      If TypeOf geometry Is GH_Line Then Return DirectCast(geometry, GH_Line).Value.ClosestPoint(pt, True)
      If TypeOf geometry Is GH_Plane Then Return DirectCast(geometry, GH_Plane).Value.ClosestPoint(pt)
      If TypeOf geometry Is GH_Circle Then Return DirectCast(geometry, GH_Circle).Value.ClosestPoint(pt)
      If TypeOf geometry Is GH_Arc Then Return DirectCast(geometry, GH_Arc).Value.ClosestPoint(pt)
      If TypeOf geometry Is GH_Box Then Return DirectCast(geometry, GH_Box).Value.ClosestPoint(pt)
      If TypeOf geometry Is GH_Rectangle Then Return DirectCast(geometry, GH_Rectangle).Value.ClosestPoint(pt)
      ' Freeform kinds: curves, surfaces and Breps (both hold a Brep), meshes.
      Dim value As Object = geometry.ScriptVariable()
      If TypeOf value Is Curve Then
        Dim t As Double
        If DirectCast(value, Curve).ClosestPoint(pt, t) Then Return DirectCast(value, Curve).PointAt(t)
      End If
      If TypeOf value Is Surface Then Return DirectCast(value, Surface).ClosestPoint(pt)
      If TypeOf value Is Brep Then Return DirectCast(value, Brep).ClosestPoint(pt)
      If TypeOf value Is Mesh Then Return DirectCast(value, Mesh).ClosestPoint(pt)
      Return Point3d.Unset
    End Function
  End Module

  Partial Public Class Component_PullPoint_OBSOLETE
    Private Shared Function ClosestPoint(pt As Point3d, geometry As IGH_GeometricGoo) As Point3d
      Return ClosestPointOn(pt, geometry)
    End Function
  End Class

  Partial Public Class Component_PullPoint
    Private Shared Function ClosestPoint(pt As Point3d, geometry As IGH_GeometricGoo) As Point3d
      Return ClosestPointOn(pt, geometry)
    End Function
  End Class
End Namespace
