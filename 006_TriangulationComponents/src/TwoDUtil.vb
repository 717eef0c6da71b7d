Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

''' <summary>
''' Maps points into the coordinates of a plane for the 2D solvers. Node i is point i (a null point
''' gives a null node) with its tag set to i. An unset plane is replaced by the best-fit plane.
''' </summary>
Public NotInheritable Class TwoDUtil
    Private Sub New()
    End Sub

    ''' <summary>Why the last mapping failed.</summary>
    Public Shared Property LastError As String = Nothing

    Public Shared Function MapPointsToPlane(points As List(Of GH_Point), ByRef plane As Plane, ByRef toPlane As Transform, ByRef toWorld As Transform, ByRef nodes As Node2List) As Boolean
        Return MapPointsToPlane(points.Select(Function(p) If(p Is Nothing, Point3d.Unset, p.Value)).ToList(), plane, toPlane, toWorld, nodes)
    End Function

    Public Shared Function MapPointsToPlane(points As List(Of Point3d), ByRef plane As Plane, ByRef toPlane As Transform, ByRef toWorld As Transform, ByRef nodes As Node2List) As Boolean
        Dim local As List(Of Point3d) = Nothing
        If Not Map(points, plane, toPlane, toWorld, local) Then Return False
        nodes = New Node2List()
        For i As Integer = 0 To local.Count - 1
            If local(i).IsValid Then nodes.Append(New Node2(local(i).X, local(i).Y) With {.tag = i}) Else nodes.Append(Nothing)
        Next
        Return True
    End Function

    Public Shared Function MapPointsToPlane(points As List(Of GH_Point), ByRef plane As Plane, ByRef toPlane As Transform, ByRef toWorld As Transform, ByRef nodes As Node3List) As Boolean
        Dim local As List(Of Point3d) = Nothing
        If Not Map(points.Select(Function(p) If(p Is Nothing, Point3d.Unset, p.Value)).ToList(), plane, toPlane, toWorld, local) Then Return False
        nodes = New Node3List()
        For i As Integer = 0 To local.Count - 1
            If local(i).IsValid Then nodes.Append(New Node3(local(i).X, local(i).Y, local(i).Z) With {.tag = i}) Else nodes.Append(Nothing)
        Next
        Return True
    End Function

    ' Fits the plane when needed, makes both transforms and gives every valid point in plane coordinates.
    Private Shared Function Map(points As List(Of Point3d), ByRef plane As Plane, ByRef toPlane As Transform, ByRef toWorld As Transform, ByRef local As List(Of Point3d)) As Boolean
        LastError = Nothing
        Dim valid As List(Of Point3d) = points.Where(Function(p) p.IsValid).ToList()
        If valid.Count = 0 Then
            LastError = "没有可映射到平面的有效点。"
            Return False
        End If
        If Not plane.IsValid Then
            Dim fit As Plane
            If Rhino.Geometry.Plane.FitPlaneToPoints(valid, fit) = PlaneFitResult.Failure OrElse Not fit.IsValid Then
                LastError = "无法为这些点拟合平面。"
                Return False
            End If
            plane = fit
        End If
        toPlane = Transform.ChangeBasis(Rhino.Geometry.Plane.WorldXY, plane)
        toWorld = Transform.ChangeBasis(plane, Rhino.Geometry.Plane.WorldXY)
        local = New List(Of Point3d)(points.Count)
        For Each p As Point3d In points
            If p.IsValid Then p.Transform(toPlane)
            local.Add(p)
        Next
        Return True
    End Function
End Class
