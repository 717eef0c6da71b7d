' Builds planar grids of hexagonal, triangular and radial cells on an input plane, with each cell
' as a closed polyline outline plus one point per cell. Each component reads a plane, a size and
' two counts in SolveInstance. It stops with an error message on an invalid plane or counts that
' are too small, then runs a nested loop over columns or rings and their cells, mapping local (x,
' y) values to world space through plane.PointAt. Curves and points go into two data trees built
' on the same paths, so matching branches pair up item by item. The two radial classes share names
' and inputs but differ in exposure, GUID and how many rings of points they emit.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace GridComponents
''' <summary>
''' Hexagonal grid laid out in columns, with every other column raised by half a hexagon height so
''' that neighbours share edges.
''' </summary>
Public Class Component_HexagonalGrid
    Inherits GH_Component

    Public Sub New()
        ' Arguments are name, nickname, description, category and subcategory, so all four grid
        ' components appear in the same toolbar group.
        MyBase.New("六边形", "HexGrid", "2D六边形单元栅格", "向量", "栅格")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "栅格的基准面", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        ' The size is the circumradius, which for a regular hexagon also equals its side length.
        pManager.AddNumberParameter("尺寸", "S", "六边形半径尺寸", GH_ParamAccess.item, 1.0)
        pManager.AddIntegerParameter("尺度X", "Ex", "基准面x向上的栅格单元数", GH_ParamAccess.item, 5)
        pManager.AddIntegerParameter("尺度Y", "Ey", "基准面y向上的栅格单元数", GH_ParamAccess.item, 5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "栅格中心处的点", GH_ParamAccess.tree)
        ' Index 1 is the point output, so by default only the outlines draw in the viewport.
        pManager.HideParameter(1)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' Grasshopper identifies this component in saved files by this GUID, so changing it
            ' would stop existing definitions from finding it.
            Return New Guid("{125DC122-8544-4617-945E-BB9A0C101C50}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.HexagonalGrid_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        'Initialize input variables
        Dim plane As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
        Dim [dim] As Double
        Dim ex As Integer
        Dim ey As Integer

        ' GetData returns False when an input yields no usable value, and AndAlso stops at the
        ' first failure, so the solve then ends without setting any output.
        If DA.GetData(0, plane) AndAlso
            DA.GetData(1, [dim]) AndAlso
            DA.GetData(2, ex) AndAlso
            DA.GetData(3, ey) Then

            'Check if plane is valid.
            If plane.IsValid = False Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的栅格平面")
                Return
            End If

            'Check if dimensions are valid.
            If ex < 1 OrElse ey < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格尺度不能小于。")
                Return
            End If

            ' Half the hexagon's height (its apothem), dim·√3/2; with dim = 1 it is about 0.866.
            Dim dy As Double = [dim] * Math.Sqrt(0.75)
            Dim a As Double = [dim]
            ' Half the circumradius, the x offset of the four vertices above and below the centre
            ' line.
            Dim w As Double = [dim] * 0.5


            Dim treeCurves As New Data.GH_Structure(Of GH_Curve)
            Dim treePoints As New Data.GH_Structure(Of GH_Point)

            ' Starting from the current iteration's target path and index keeps each iteration's
            ' branches separate when Grasshopper runs the component several times for list inputs.
            Dim path As New Data.GH_Path(DA.ParameterTargetPath(0))
            path = path.AppendElement(DA.ParameterTargetIndex(0))

            ' Counts up in step with i, so column i always lands in branch {…, i}.
            Dim i2 As Integer = -1
            For i As Integer = 0 To ex - 1
                i2 += 1

                ' Odd columns are raised by dy so they sit in the notches of the even columns
                ' beside them.
                Dim offy As Double = Grasshopper.Utility.TernaryIf(Of Double)(i Mod 2 = 0, 0, dy)
                ' Column centres are 1.5·dim apart, which for flat-topped hexagons makes
                ' neighbouring columns share an edge; with dim = 1, column 2 is centred at x = 3.
                Dim lenx As Double = 1.5 * i * [dim]

                Dim branchCurves As New List(Of GH_Curve)
                Dim branchPoints As New List(Of GH_Point)
                For j As Integer = 0 To ey - 1

                    ' Rows are one full hexagon height (2·dy) apart; with dim = 1, i = 1 and j = 1
                    ' this gives y = 1.732 + 0.866 ≈ 2.598.
                    Dim leny As Double = j * (2.0 * dy) + offy

                    ' Six corners, starting at the right-hand vertex and going counter-clockwise
                    ' in plane coordinates, with the first repeated at the end to close the
                    ' outline; hence room for 7 points.
                    Dim pts As New Rhino.Geometry.Polyline(7)
                    pts.Add(plane.PointAt(lenx + a, leny))
                    pts.Add(plane.PointAt(lenx + w, leny + dy))
                    pts.Add(plane.PointAt(lenx - w, leny + dy))
                    pts.Add(plane.PointAt(lenx - a, leny))
                    pts.Add(plane.PointAt(lenx - w, leny - dy))
                    pts.Add(plane.PointAt(lenx + w, leny - dy))
                    pts.Add(plane.PointAt(lenx + a, leny))

                    branchCurves.Add(New GH_Curve(New Rhino.Geometry.PolylineCurve(pts)))
                    branchPoints.Add(New GH_Point(plane.PointAt(lenx, leny)))

                Next

                ' Each column becomes one branch, and both trees use the same path so that curve k
                ' and point k describe the same cell.
                treeCurves.AppendRange(branchCurves, path.AppendElement(i2))
                treePoints.AppendRange(branchPoints, path.AppendElement(i2))
            Next

            DA.SetDataTree(0, treeCurves)
            DA.SetDataTree(1, treePoints)

        End If

    End Sub
End Class

''' <summary>
''' Triangular grid of equilateral cells, with orientation alternating in a checkerboard pattern so
''' that each column is a strip of interlocking triangles.
''' </summary>
Public Class Component_TriangularGrid
    Inherits GH_Component

    Public Sub New()
        MyBase.New("三角形", "TriGrid", "2D三角形单元栅格", "向量", "栅格")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "栅格的基准面", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        pManager.AddNumberParameter("尺寸", "S", "三角形边的尺寸", GH_ParamAccess.item, 1.0)
        pManager.AddIntegerParameter("尺度X", "Ex", "基准面x向上的栅格单元数", GH_ParamAccess.item, 5)
        pManager.AddIntegerParameter("尺度Y", "Ey", "基准面y向上的栅格单元数", GH_ParamAccess.item, 5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "栅格中心处的点", GH_ParamAccess.tree)
        pManager.HideParameter(1)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{86A9944B-DEA5-4126-9433-9E95FF07927A}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.TriangularGrid_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        'Initialize input variables
        Dim plane As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
        Dim [dim] As Double
        Dim ex As Integer
        Dim ey As Integer

        If DA.GetData(0, plane) AndAlso
            DA.GetData(1, [dim]) AndAlso
            DA.GetData(2, ex) AndAlso
            DA.GetData(3, ey) Then

            'Check if plane is valid.
            If plane.IsValid = False Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的栅格平面")
                Return
            End If

            'Check if dimensions are valid.
            If ex < 1 OrElse ey < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格尺度不能小于。")
                Return
            End If

            ' Height of an equilateral triangle with side dim, which also serves as the row
            ' spacing.
            Dim dy As Double = [dim] * Math.Sqrt(0.75)

            Dim treeCurves As New Data.GH_Structure(Of GH_Curve)
            Dim treePoints As New Data.GH_Structure(Of GH_Point)

            Dim path As New Data.GH_Path(DA.ParameterTargetPath(0))
            path = path.AppendElement(DA.ParameterTargetIndex(0))

            Dim i2 As Integer = -1
            For i As Integer = 0 To ex - 1

                i2 += 1

                ' Columns step by half a side, so adjacent columns overlap and their triangles
                ' interlock; lenx2 is the midpoint, where the apex (or the downward tip) sits.
                Dim lenx0 As Double = i * 0.5 * [dim]
                Dim lenx1 As Double = lenx0 + [dim]
                Dim lenx2 As Double = 0.5 * (lenx0 + lenx1)

                Dim branchCurves As New List(Of GH_Curve)
                Dim branchPoints As New List(Of GH_Point)

                For j As Integer = 0 To ey - 1

                    Dim leny0 As Double = j * dy
                    Dim leny1 As Double = leny0 + dy
                    Dim leny2 As Double

                    Dim pts As New Rhino.Geometry.Polyline(4)
                    ' An even i + j gives an upward triangle with its base on leny0, and an odd
                    ' sum gives a downward one with its top edge on leny1, so orientation flips
                    ' along both rows and columns.
                    If (i + j) Mod 2 = 0 Then
                        pts.Add(plane.PointAt(lenx0, leny0))
                        pts.Add(plane.PointAt(lenx1, leny0))
                        pts.Add(plane.PointAt(lenx2, leny1))
                        pts.Add(plane.PointAt(lenx0, leny0))
                        ' Holds the sum of the three vertex y values, which is divided by 3 below
                        ' to get the centroid height.
                        leny2 = leny0 + leny0 + leny1
                    Else
                        pts.Add(plane.PointAt(lenx2, leny0))
                        pts.Add(plane.PointAt(lenx1, leny1))
                        pts.Add(plane.PointAt(lenx0, leny1))
                        pts.Add(plane.PointAt(lenx2, leny0))
                        leny2 = leny0 + leny1 + leny1
                    End If

                    branchCurves.Add(New GH_Curve(New Rhino.Geometry.PolylineCurve(pts)))
                    ' The three x values average to lenx2, so this point is the centroid; with dim
                    ' = 1, i = 1 and j = 0 the downward triangle (1,0), (1.5,0.866), (0.5,0.866)
                    ' gives (1.0, 0.577).
                    branchPoints.Add(New GH_Point(plane.PointAt(lenx2, (1.0 / 3.0) * leny2)))

                Next

                treeCurves.AppendRange(branchCurves, path.AppendElement(i2))
                treePoints.AppendRange(branchPoints, path.AppendElement(i2))
            Next

            DA.SetDataTree(0, treeCurves)
            DA.SetDataTree(1, treePoints)

        End If


    End Sub
End Class

''' <summary>
''' Radial grid kept under its own GUID with hidden exposure, so it stays off the toolbar while
''' definitions that already use it still load.
''' </summary>
Public Class Component_RadialGrid_OBSOLETE
    Inherits GH_Component

    Public Sub New()
        MyBase.New("径向", "RadGrid", "2D径向栅格", "向量", "栅格")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "栅格的基准面", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        pManager.AddNumberParameter("尺寸", "S", "同心栅格环之间的距离", GH_ParamAccess.item, 1.0)
        pManager.AddIntegerParameter("尺度R", "Er", "径向上的栅格单元数", GH_ParamAccess.item, 5)
        pManager.AddIntegerParameter("尺度P", "Ep", "极向上的栅格单元数", GH_ParamAccess.item, 20)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "栅格节点处的点", GH_ParamAccess.tree)
        pManager.HideParameter(1)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{773183D0-8C00-4fe4-A38C-F8D2408B7415}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.RadialGrid_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        'Initialize input variables
        Dim plane As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
        Dim [dim] As Double
        Dim er As Integer
        Dim ep As Integer

        If DA.GetData(0, plane) AndAlso
            DA.GetData(1, [dim]) AndAlso
            DA.GetData(2, er) AndAlso
            DA.GetData(3, ep) Then

            'Check if plane is valid.
            If plane.IsValid = False Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的栅格平面")
                Return
            End If

            'Check if dimensions are valid.
            If er < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格径向尺度不能小于1。")
                Return
            End If
            ' At least three sectors are required before the angular step 2π/ep is used.
            If ep < 3 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格极向尺度不能小于3。")
                Return
            End If

            Dim treeCurves As New Data.GH_Structure(Of GH_Curve)
            Dim treePoints As New Data.GH_Structure(Of GH_Point)

            Dim path As New Data.GH_Path(DA.ParameterTargetPath(0))
            path = path.AppendElement(DA.ParameterTargetIndex(0))

            Dim i2 As Integer = -1
            For i As Integer = 0 To er - 1

                i2 += 1

                ' Ring i spans radii i·dim to (i+1)·dim, so ring 0 starts at the plane origin.
                Dim lenr0 As Double = (i + 0) * [dim]
                Dim lenr1 As Double = (i + 1) * [dim]

                Dim branchCurves As New List(Of GH_Curve)
                Dim branchPoints As New List(Of GH_Point)
                For j As Integer = 0 To ep - 1

                    ' Angles are in radians, with each sector spanning 2π/ep; ep = 20 gives about
                    ' 0.314 rad (18°) per sector.
                    Dim deg0 As Double = 2.0 * Math.PI / ep * j
                    Dim deg1 As Double = 2.0 * Math.PI / ep * (j + 1)

                    Dim pts As New Rhino.Geometry.Polyline(5)
                    ' x uses sine and y uses cosine, so angle 0 lies on the plane's y axis and
                    ' increasing angles turn toward +x; cell sides between corners are straight
                    ' chords, not arcs.
                    pts.Add(plane.PointAt(lenr0 * Math.Sin(deg0), lenr0 * Math.Cos(deg0)))
                    pts.Add(plane.PointAt(lenr1 * Math.Sin(deg0), lenr1 * Math.Cos(deg0)))
                    pts.Add(plane.PointAt(lenr1 * Math.Sin(deg1), lenr1 * Math.Cos(deg1)))
                    pts.Add(plane.PointAt(lenr0 * Math.Sin(deg1), lenr0 * Math.Cos(deg1)))
                    ' Repeating the first corner closes the quadrilateral.
                    pts.Add(pts(0))
                    ' In ring 0 both inner corners and the closing point coincide at the origin,
                    ' so removing the zero-length segments leaves the innermost cells as
                    ' triangles.
                    If i = 0 Then
                        pts.DeleteShortSegments(1.0E-32)
                    End If

                    branchCurves.Add(New GH_Curve(New Rhino.Geometry.PolylineCurve(pts)))
                    ' The point is the inner corner at deg0, so every point in ring 0 is the plane
                    ' origin, repeated ep times.
                    branchPoints.Add(New GH_Point(pts(0)))

                Next

                treeCurves.AppendRange(branchCurves, path.AppendElement(i2))
                treePoints.AppendRange(branchPoints, path.AppendElement(i2))
            Next

            DA.SetDataTree(0, treeCurves)
            DA.SetDataTree(1, treePoints)

        End If

    End Sub
End Class

''' <summary>
''' Current radial grid, which emits one more ring of points than cells so that the outer boundary
''' also gets nodes.
''' </summary>
Public Class Component_RadialGrid
    Inherits GH_Component

    Public Sub New()
        MyBase.New("径向", "RadGrid", "2D径向栅格", "向量", "栅格")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "栅格的基准面", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        pManager.AddNumberParameter("尺寸", "S", "同心栅格环之间的距离", GH_ParamAccess.item, 1.0)
        pManager.AddIntegerParameter("尺度R", "Er", "径向上的栅格单元数", GH_ParamAccess.item, 5)
        pManager.AddIntegerParameter("尺度P", "Ep", "极向上的栅格单元数", GH_ParamAccess.item, 20)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "栅格节点处的点", GH_ParamAccess.tree)
        pManager.HideParameter(1)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{66EEDC35-187D-4dab-B49B-408491B1255F}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.RadialGrid_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        'Initialize input variables
        Dim plane As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
        Dim [dim] As Double
        Dim er As Integer
        Dim ep As Integer

        If DA.GetData(0, plane) AndAlso
            DA.GetData(1, [dim]) AndAlso
            DA.GetData(2, er) AndAlso
            DA.GetData(3, ep) Then

            'Check if plane is valid.
            If plane.IsValid = False Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的栅格平面")
                Return
            End If

            'Check if dimensions are valid.
            If er < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格径向尺度不能小于1。")
                Return
            End If
            ' As in the other radial component, fewer than three sectors is rejected before the
            ' angles are computed.
            If ep < 3 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "栅格极向尺度不能小于3。")
                Return
            End If

            Dim treeCurves As New Data.GH_Structure(Of GH_Curve)
            Dim treePoints As New Data.GH_Structure(Of GH_Point)

            Dim path As New Data.GH_Path(DA.ParameterTargetPath(0))
            path = path.AppendElement(DA.ParameterTargetIndex(0))

            Dim i2 As Integer = -1
            ' Runs to er inclusive, so there is one extra pass beyond the last ring of cells.
            For i As Integer = 0 To er
                i2 += 1

                Dim lenr0 As Double = (i + 0) * [dim]
                Dim lenr1 As Double = (i + 1) * [dim]

                Dim branchCurves As New List(Of GH_Curve)
                Dim branchPoints As New List(Of GH_Point)
                For j As Integer = 0 To ep - 1

                    Dim deg0 As Double = 2.0 * Math.PI / ep * j
                    Dim deg1 As Double = 2.0 * Math.PI / ep * (j + 1)

                    Dim pts As New Rhino.Geometry.Polyline(5)
                    ' Corners follow the same sine/cosine layout as the other radial component,
                    ' with angle 0 on the plane's y axis.
                    pts.Add(plane.PointAt(lenr0 * Math.Sin(deg0), lenr0 * Math.Cos(deg0)))
                    pts.Add(plane.PointAt(lenr1 * Math.Sin(deg0), lenr1 * Math.Cos(deg0)))
                    pts.Add(plane.PointAt(lenr1 * Math.Sin(deg1), lenr1 * Math.Cos(deg1)))
                    pts.Add(plane.PointAt(lenr0 * Math.Sin(deg1), lenr0 * Math.Cos(deg1)))
                    pts.Add(pts(0))
                    ' In ring 0 the inner radius is zero, so the coincident corners are removed
                    ' and the inner cells become triangles.
                    If i = 0 Then
                        pts.DeleteShortSegments(1.0E-32)
                    End If

                    branchCurves.Add(New GH_Curve(New Rhino.Geometry.PolylineCurve(pts)))
                    ' Each node is the inner corner at deg0; in the extra pass (i = er) these fall
                    ' on the outer radius er·dim.
                    branchPoints.Add(New GH_Point(pts(0)))

                Next

                ' Curves are kept only for the first er rings, but points are kept for all er + 1;
                ' with er = 5 and dim = 1, curve branches run 0–4 while point branches run 0–5,
                ' the last lying on radius 5.
                If i < er Then treeCurves.AppendRange(branchCurves, path.AppendElement(i2))
                treePoints.AppendRange(branchPoints, path.AppendElement(i2))
            Next

            ' The two trees therefore differ by one branch, so downstream logic must not assume
            ' they pair branch for branch.
            DA.SetDataTree(0, treeCurves)
            DA.SetDataTree(1, treePoints)

        End If

    End Sub
End Class

End Namespace
