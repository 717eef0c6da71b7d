' An abstract base for random point population. It owns a Random built from a seed, and offers
' helpers that draw doubles and integers in given ranges. Subclasses supply NextPoint for one
' candidate and BoundingBox for the region's extent. The public Populate accepts any sequence of
' existing points and forwards to the Point3dList overload of this partial class.
Imports Rhino.Geometry
Imports Rhino.Collections
Imports System
Imports System.Collections.Generic

Namespace PointComponents


Partial Public MustInherit Class PopulationSolver
  ''' <summary>
  ''' One Random per solver means a given seed reproduces the same sequence of draws.
  ''' </summary>
  Private m_random As Random

  Protected MustOverride Function NextPoint() As Point3d
  Protected MustOverride Function BoundingBox() As BoundingBox

  Protected Sub New(ByVal seed As Integer)
    m_random = New Random(seed)
  End Sub

  Protected Function RandomNumber() As Double
    Return m_random.NextDouble()
  End Function
  Protected Function RandomNumber(ByVal min As Double, ByVal max As Double) As Double
    ' Maps a draw in [0,1) linearly into [min, max); with min 2 and max 6, a draw of 0.25 gives 3.
    Return (min + m_random.NextDouble() * (max - min))
  End Function
  Protected Function RandomInteger(ByVal max As Integer) As Integer
    Return m_random.Next(max)
  End Function
  Protected Function RandomInteger(ByVal min As Integer, ByVal max As Integer) As Integer
    ' Random.Next treats min as inclusive and max as exclusive, and throws when max is less than
    ' min.
    Return m_random.Next(min, max)
  End Function

  Public Function Populate(ByVal count As Integer, ByVal existing As IEnumerable(Of Point3d)) As Point3dList
    If (existing Is Nothing) Then
      ' The cast to Point3dList selects the Point3dList overload rather than calling this one
      ' again with Nothing.
      Return Populate(count, CType(Nothing, Point3dList))
    End If
    ' A new Point3dList is built from the sequence, so the overload works on its own list instead
    ' of the caller's collection.
    Return Populate(count, New Point3dList(existing))
  End Function
End Class
End Namespace
