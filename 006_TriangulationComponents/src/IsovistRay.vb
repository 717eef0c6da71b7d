Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

''' <summary>
''' The ray test shared by the isovist and projection components: the line against one obstacle of
''' the kinds the input names (curves, planes, meshes and breps), giving the hit nearest the start.
''' </summary>
Partial Public Class Component_IsovistRay

    ''' <summary>
    ''' Returns Intersection and sets intersection to the hit nearest line.From. Any other result
    ''' leaves intersection untouched, so callers should read it only after Intersection. Each
    ''' branch gathers its candidate hits on the segment, and one shared step at the end picks the
    ''' nearest.
    ''' </summary>
    Public Shared Function LineObstacleIntersect(line As Line, obstacle As IGH_GeometricGoo, ByRef intersection As Point3d) As LineObstacleResult
        If obstacle Is Nothing Then Return LineObstacleResult.NullObstacle
        ' The line, curve and brep tests use this document tolerance; the plane test and
        ' RayTriangle do not.
        Dim tol As Double = GH_Component.DocumentTolerance()
        Dim hits As New List(Of Point3d)

        If TypeOf obstacle Is GH_Line Then
            Dim a, b As Double
            ' The final True keeps both lines to their finite segments, and a is the parameter on
            ' line, so the point is taken on the ray rather than on the obstacle.
            If Rhino.Geometry.Intersect.Intersection.LineLine(line, CType(obstacle, GH_Line).Value, a, b, tol, True) Then hits.Add(line.PointAt(a))
        ElseIf TypeOf obstacle Is GH_Plane Then
            Dim t As Double
            ' LinePlane works on the infinite line, so a t outside 0..1 lies past an end of the
            ' segment and is dropped; a line parallel to the plane returns False.
            If Rhino.Geometry.Intersect.Intersection.LinePlane(line, CType(obstacle, GH_Plane).Value, t) AndAlso t >= 0.0 AndAlso t <= 1.0 Then hits.Add(line.PointAt(t))
        ElseIf TypeOf obstacle Is GH_Curve Then
            Dim events As CurveIntersections = Rhino.Geometry.Intersect.Intersection.CurveCurve(New LineCurve(line), CType(obstacle, GH_Curve).Value, tol, tol)
            If events IsNot Nothing Then
                For i As Integer = 0 To events.Count - 1
                    ' PointA lies on the first curve given, the line, as in the other branches.
                    hits.Add(events(i).PointA)
                Next
            End If
        ElseIf TypeOf obstacle Is GH_Mesh Then
            Dim mesh As Mesh = CType(obstacle, GH_Mesh).Value
            If mesh Is Nothing Then Return LineObstacleResult.NullObstacle
            For f As Integer = 0 To mesh.Faces.Count - 1
                Dim face As MeshFace = mesh.Faces(f)
                Dim hit As Point3d
                If RayTriangle(line, mesh.Vertices(face.A), mesh.Vertices(face.B), mesh.Vertices(face.C), hit) Then hits.Add(hit)
                ' Quads are split along A-C into triangles ABC and ACD; a triangle face has C
                ' equal to D and skips the second test.
                If face.C <> face.D AndAlso RayTriangle(line, mesh.Vertices(face.A), mesh.Vertices(face.C), mesh.Vertices(face.D), hit) Then hits.Add(hit)
            Next
        ElseIf TypeOf obstacle Is GH_Brep OrElse TypeOf obstacle Is GH_Surface Then
            ' Both kinds are handled as a Brep so they share one CurveBrep test.
            Dim brep As Brep = If(TypeOf obstacle Is GH_Brep, CType(obstacle, GH_Brep).Value, CType(obstacle, GH_Surface).Value)
            If brep Is Nothing Then Return LineObstacleResult.NullObstacle
            Dim overlaps As Curve() = Nothing
            Dim points As Point3d() = Nothing
            ' Overlap curves, where the line runs along a face, are ignored; only point hits
            ' count.
            If Rhino.Geometry.Intersect.Intersection.CurveBrep(New LineCurve(line), brep, tol, overlaps, points) AndAlso points IsNot Nothing Then hits.AddRange(points)
        Else
            Return LineObstacleResult.UnhandledType
        End If

        If hits.Count = 0 Then Return LineObstacleResult.NoResult
        Dim start As Point3d = line.From
        ' OrderBy is stable, so hits at equal distance resolve to the one found first.
        intersection = hits.OrderBy(Function(p) p.DistanceTo(start)).First()
        Return LineObstacleResult.Intersection
    End Function

    ' Line segment against one triangle (Moller-Trumbore).
    Private Shared Function RayTriangle(line As Line, a As Point3d, b As Point3d, c As Point3d, ByRef hit As Point3d) As Boolean
        ' d is not unitized, so t below is a fraction of the segment: a line from (0,0,-1) to
        ' (0,0,1) through a triangle on z=0 around the origin gives t = 0.5 and a hit at (0,0,0).
        Dim d As Vector3d = line.Direction
        Dim e1 As Vector3d = b - a, e2 As Vector3d = c - a
        Dim p As Vector3d = Vector3d.CrossProduct(d, e2)
        Dim det As Double = e1 * p
        ' A near-zero determinant means the segment is parallel to the triangle's plane, and no
        ' hit is reported even when it lies in that plane.
        If Math.Abs(det) < 1.0E-12 Then Return False
        Dim s As Vector3d = line.From - a
        Dim u As Double = (s * p) / det
        ' u and v are the barycentric weights of b and c; the point is inside only while u, v and
        ' u+v stay within 0..1, edges included.
        If u < 0.0 OrElse u > 1.0 Then Return False
        Dim q As Vector3d = Vector3d.CrossProduct(s, e1)
        Dim v As Double = (d * q) / det
        If v < 0.0 OrElse u + v > 1.0 Then Return False
        Dim t As Double = (e2 * q) / det
        ' Keeps only hits between line.From (t = 0) and line.To (t = 1).
        If t < 0.0 OrElse t > 1.0 Then Return False
        hit = line.PointAt(t)
        Return True
    End Function
End Class
