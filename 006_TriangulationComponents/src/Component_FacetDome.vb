' Fits a sphere through the input points and splits it into flat facets, one per point.
' SolveInstance projects each point onto the fitted sphere and stores the tangent plane there. It
' keeps a placeholder for null or failed points, so the plane list stays index-aligned with the
' input. SolvePattern then handles one plane at a time: it clips the trimming box by that plane,
' cuts the outline with the lines where the other tangent planes meet it, and maps the result back
' to world space. The dome surface is output before the facets, so it is set even when no facet
' curve comes out.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Geometry
Imports Rhino
Imports Rhino.Collections
Imports Grasshopper.Kernel.Geometry.Delaunay
Imports Grasshopper.Kernel.Geometry.Voronoi

Public Class Component_FacetDome
    Inherits GH_Component

    Public Sub New()
        MyBase.New("多面穹顶", "Facet", "创建一个多面穹顶", "网格", "三角剖分")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{190C0070-8CBF-4347-94C2-D84BBB488D55}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.FacetDome_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "用于描述多面中心的穹顶上的点", GH_ParamAccess.list)
        pManager.AddBoxParameter("方盒", "B", "(可选)多面边界的边界方盒", GH_ParamAccess.item)
        pManager.AddNumberParameter("半径", "R", "(可选)多面的半径", GH_ParamAccess.item)
        pManager(1).Optional = True
        pManager(2).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddCurveParameter("图案", "P", "完整的多面图案", GH_ParamAccess.list)
        pManager.AddSurfaceParameter("穹顶", "D", "穹顶曲面", GH_ParamAccess.item)
        pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim _input As New List(Of GH_Point)
        If (DA.GetDataList(0, _input)) Then
            Dim inValid As List(Of GH_Point) = DA.Util_RemoveNullRefs(_input)
            If (inValid.Count < 4) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于图案的点不足。你至少需要四个。")
                Return
            End If

            ' Null entries are skipped here but kept in _input, whose indices drive the plane and
            ' curve lists below.
            Dim pts As New Point3dList(_input.Count)
            For Each p As GH_Point In _input
                If (p IsNot Nothing) Then pts.Add(p.Value)
            Next

            Dim sphere As Sphere = Sphere.FitSphereToPoints(pts)
            If (Not sphere.IsValid) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "穹顶不能被拟合。")
                Return
            ElseIf (sphere.Radius < RhinoMath.SqrtEpsilon) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "圆顶拟合半径无效")
                Return
            End If
            Dim srf As NurbsSurface = sphere.ToNurbsSurface()

            DA.SetData(1, srf)

            '生成剪裁用的盒子
            Dim _bnd As New Box
            ' When no box is supplied, _bnd keeps its default value, which fails IsValid, so a box
            ' is generated from the points.
            DA.GetData(1, _bnd)
            If (Not _bnd.IsValid) Then
                Dim outPoints As New Point3dList(_input.Count)
                For i As Integer = 0 To _input.Count - 1
                    If (_input(i) IsNot Nothing) Then outPoints.Add(_input(i).Value)
                Next

                _bnd = New Box(outPoints.BoundingBox)
                ' PointAt with normalized 0 and 1 gives opposite corners, so the box grows by its
                ' own diagonal in every direction, leaving room for facets that reach past the
                ' outermost points.
                _bnd.Inflate(_bnd.PointAt(0, 0, 0).DistanceTo(_bnd.PointAt(1, 1, 1)))
                ' Each Inflate(10) widens all three axes at once, and the three checks run one
                ' after another against the updated box, so a flat point set with zero Z length
                ' also enlarges X and Y.
                If (_bnd.X.Length < 10) Then _bnd.Inflate(10)
                If (_bnd.Y.Length < 10) Then _bnd.Inflate(10)
                If (_bnd.Z.Length < 10) Then _bnd.Inflate(10)
            End If

            '手动处理半径
            Dim _r As Double = Double.MinValue
            ' _r keeps Double.MinValue when R is unconnected; SolvePattern treats that, any
            ' negative value and Double.MaxValue as a request for straight polyline edges.
            DA.GetData(2, _r)

            '生成每个多面的坐标平面
            Dim _planes As New List(Of Plane)(_input.Count)
            For i As Integer = 0 To _input.Count - 1
                ' Nothing here becomes a default Plane, which fails IsValid in SolvePattern and is
                ' also skipped as a neighbour, so null points give null curves without shifting
                ' indices.
                If (_input(i) Is Nothing) Then
                    _planes.Add(Nothing)
                Else
                    Dim t As Double, s As Double
                    ' The closest point on the sphere and the surface normal there define the
                    ' tangent plane for this facet; a failed projection is reported and then
                    ' handled like a null point.
                    If (Not srf.ClosestPoint(_input(i).Value, s, t)) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "多面投影到穹顶上失败")
                        _planes.Add(Nothing)
                    Else
                        Dim ptt As Point3d = srf.PointAt(s, t)
                        Dim v3 As Vector3d = srf.NormalAt(s, t)
                        _planes.Add(New Plane(ptt, v3))
                    End If
                End If
            Next

            Dim crvs As New List(Of GH_Curve)
            For i As Integer = 0 To _input.Count - 1
                ' Every facet receives the full plane list, so its edges can come from any other
                ' tangent plane.
                Dim crv As Curve = SolvePattern(_planes, i, _bnd, _r)
                If (crv Is Nothing) Then
                    crvs.Add(Nothing)
                Else
                    crvs.Add(New GH_Curve(crv))
                End If
            Next
            DA.SetDataList(0, crvs)
        End If
    End Sub

    ''' <summary>
    ''' Builds the facet for planes(index) in that plane's local 2D frame. xform moves the other
    ''' planes into this frame so the facet plane becomes World XY, and basis at the end carries the
    ''' finished curve back. Returns Nothing for an invalid plane or when the plane gives no box
    ''' outline.
    ''' </summary>
    Protected Function SolvePattern(planes As List(Of Plane), index As Integer, box As Box, radius As Double) As Curve
        Dim pln As Plane = planes(index)
        If (Not pln.IsValid) Then Return Nothing
        Dim xform As Transform = Transform.ChangeBasis(Plane.WorldXY, planes(index))

        '生成多面的主要区块，将它们通过泰森单元切成块
        Dim boundary As Node2List = Component_PlanarVoronoi_OBSOLETE.BoxPlaneBoundary(box, pln)
        ' A tangent plane that misses the box, or only touches it, gives no facet.
        If (boundary Is Nothing) Then Return Nothing
        ' The cell starts as the clipped box outline, seeded at the local origin, which is the
        ' facet's own tangent point.
        Dim _cell As New Cell2(New Node2(0, 0), boundary.InternalList)
        For i As Integer = 0 To planes.Count - 1
            If (i = index) Then Continue For

            If (Not planes(i).IsValid) Then Continue For

            Dim p As Plane = planes(i)
            p.Transform(xform)
            Dim line As Line
            ' Two tangent planes of the sphere meet along a line in the facet plane. Parallel
            ' planes have no intersection line and cut nothing.
            If (Intersect.Intersection.PlanePlane(Plane.WorldXY, p, line)) Then
                ' Only X and Y are kept because, after xform, the line lies in the local XY plane.
                Dim l As New Line2(line.From.X, line.From.Y, line.To.X, line.To.Y)
                _cell.Slice(l)
            End If
        Next

        '如果传递半径，就将多面转换为多段曲线，否则就使用多段线
        Dim c As Curve = Nothing
        ' With R unconnected (_r = Double.MinValue) this takes the polyline branch; with R = 0.5,
        ' ToPolyCurve receives 0.5.
        If (radius < 0.0 OrElse radius = Double.MaxValue) Then
            c = New PolylineCurve(_cell.ToPolyline())
        Else
            c = _cell.ToPolyCurve(radius)
        End If

        Dim basis As Transform = Transform.ChangeBasis(pln, Plane.WorldXY)
        c.Transform(basis)
        Return c
    End Function
End Class
