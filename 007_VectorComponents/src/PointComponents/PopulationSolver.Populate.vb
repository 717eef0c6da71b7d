Imports Rhino.Geometry
Imports Rhino.Collections

Namespace PointComponents

  ' The other half of PopulationSolver: spreads new points by best-candidate sampling.
  Partial Public MustInherit Class PopulationSolver
    Private Const Candidates As Integer = 10

    ''' <summary>
    ''' Adds count points one by one. Each is the candidate (of a few drawn by NextPoint) that lies
    ''' farthest from the existing points and from those added so far. Returns the new points only.
    ''' </summary>
    Public Function Populate(ByVal count As Integer, ByVal existing As Point3dList) As Point3dList
      Dim all As New Point3dList()
      If existing IsNot Nothing Then all.AddRange(existing.Where(Function(p) p.IsValid))
      Dim result As New Point3dList(count)
      ' With nothing to keep away from, every candidate is as far as the region's diagonal.
      Dim far As Double = BoundingBox().Diagonal.Length
      For i As Integer = 1 To count
        Dim best As Point3d = Point3d.Unset
        Dim bestDistance As Double = -1
        For c As Integer = 1 To Candidates
          Dim candidate As Point3d = NextPoint()
          Dim d As Double = far
          For Each p As Point3d In all
            d = Math.Min(d, candidate.DistanceTo(p))
          Next
          If d > bestDistance Then
            best = candidate
            bestDistance = d
          End If
        Next
        all.Add(best)
        result.Add(best)
      Next
      Return result
    End Function
  End Class
End Namespace
