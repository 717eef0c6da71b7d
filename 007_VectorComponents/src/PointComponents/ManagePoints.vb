' Converts between point lists and flat number lists under a CoordinateMask, and also holds two
' hidden grid generators. Pt2Num appends each point's selected coordinates in mask order. Num2Pt
' first checks that the number count fits the mask's axis count, then reads the numbers back in
' groups of that size in the same order, so a round trip with the same mask rebuilds the masked
' coordinates. Both components seed their mask input with a CoordinateMaskParam holding XYZ. The
' two OBSOLETE components lay out rectangular or hexagonal cells on a plane and output grid
' points, cell outlines and cell-centre planes.
Imports System
Imports System.Collections.Generic

Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters


Namespace PointComponents

    Public Class Component_PointsToNumbers
        Inherits GH_Component

        Public Sub New()
            MyBase.New("点至数值", "Pt2Num", "将一列点转换成一列数值", "向量", "点")
        End Sub

        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.PointsToNumbers_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{D24169CC-9922-4923-92BC-B9222EFC413F}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)

            ' The parameter is given XYZ as persistent data before registration, so the input uses
            ' XYZ until it is changed through its menu or fed by a wire.
            Dim mask As New CoordinateMaskParam
            mask.SetPersistentData(CoordinateMask.XYZ)

            ' The default point (1,2,3) makes an unconnected component output 1, 2, 3 under the
            ' XYZ mask.
            pManager.AddPointParameter("点", "P", "要解析的点", GH_ParamAccess.list, New Point3d(1, 2, 3))
            pManager.AddParameter(mask, "掩码", "M", "坐标提取的掩码", GH_ParamAccess.item)

        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)

            pManager.AddNumberParameter("数值", "N", "一列有序的坐标", GH_ParamAccess.list)

        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim pts As New List(Of Point3d)
            ' XYZ only initialises the variable; if either GetData call fails, nothing is written
            ' to the output.
            Dim mask As CoordinateMask = CoordinateMask.XYZ

            If DA.GetDataList(0, pts) AndAlso DA.GetData(1, mask) Then

                Dim list As New List(Of Double)()
                ' The output is flat: each point's selected coordinates in mask order, one point
                ' after another. For example, points (1,2,3) and (4,5,6) with ZX give 3, 1, 6, 4.
                For i = 0 To pts.Count - 1

                    Select Case mask
                        Case CoordinateMask.X : list.Add(pts(i).X)
                        Case CoordinateMask.XY : list.Add(pts(i).X) : list.Add(pts(i).Y)
                        Case CoordinateMask.XZ : list.Add(pts(i).X) : list.Add(pts(i).Z)
                        Case CoordinateMask.XYZ : list.Add(pts(i).X) : list.Add(pts(i).Y) : list.Add(pts(i).Z)
                        Case CoordinateMask.XZY : list.Add(pts(i).X) : list.Add(pts(i).Z) : list.Add(pts(i).Y)
                        Case CoordinateMask.Y : list.Add(pts(i).Y)
                        Case CoordinateMask.YX : list.Add(pts(i).Y) : list.Add(pts(i).X)
                        Case CoordinateMask.YZ : list.Add(pts(i).Y) : list.Add(pts(i).Z)
                        Case CoordinateMask.YXZ : list.Add(pts(i).Y) : list.Add(pts(i).X) : list.Add(pts(i).Z)
                        Case CoordinateMask.YZX : list.Add(pts(i).Y) : list.Add(pts(i).Z) : list.Add(pts(i).X)
                        Case CoordinateMask.Z : list.Add(pts(i).Z)
                        Case CoordinateMask.ZX : list.Add(pts(i).Z) : list.Add(pts(i).X)
                        Case CoordinateMask.ZY : list.Add(pts(i).Z) : list.Add(pts(i).Y)
                        Case CoordinateMask.ZXY : list.Add(pts(i).Z) : list.Add(pts(i).X) : list.Add(pts(i).Y)
                        Case CoordinateMask.ZYX : list.Add(pts(i).Z) : list.Add(pts(i).Y) : list.Add(pts(i).X)
                        ' Any other mask value, such as Unset, skips every point, so the output is
                        ' an empty list and no error is raised.
                        Case Else
                            Continue For
                    End Select

                Next i

                DA.SetDataList(0, list)

            End If

        End Sub

    End Class

    Public Class Component_NumbersToPoints
        Inherits GH_Component

        Public Sub New()
            MyBase.New("数值至点", "Num2Pt", "将一列数值转换成一列点", "向量", "点")
        End Sub

        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.NumbersToPoints_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{0AE07DA9-951B-4b9b-98CA-D312C252374D}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)

            ' The persistent numbers 1, 2, 3 together with the XYZ mask make the default output
            ' the single point (1,2,3), matching Pt2Num's default input.
            Dim values As New Param_Number()
            values.SetPersistentData(1.0, 2.0, 3.0)

            Dim mask As New CoordinateMaskParam()
            mask.SetPersistentData(CoordinateMask.XYZ)

            pManager.AddParameter(values, "数值", "N", "要合并成点的数值", GH_ParamAccess.list)
            pManager.AddParameter(mask, "掩码", "M", "坐标组成的掩码", GH_ParamAccess.item)

        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)

            pManager.AddPointParameter("点", "P", "一列有序的点", GH_ParamAccess.list)

        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim xyzs As New List(Of Double)()
            Dim mask As CoordinateMask = CoordinateMask.XYZ

            If DA.GetDataList(0, xyzs) AndAlso DA.GetData(1, mask) Then

                ' The count is checked before reading because the loop reads whole groups and
                ' would index past the end on a partial one. Two-axis masks need a multiple of 2,
                ' three-axis masks a multiple of 3, and one-axis masks accept any count. For
                ' example, 7 numbers with XY give 7 Mod 2 = 1, so an error is raised and there is
                ' no output. An empty list passes every check and yields an empty point list.
                Select Case mask
                    Case CoordinateMask.XY, CoordinateMask.XZ, CoordinateMask.YX, CoordinateMask.YZ, CoordinateMask.ZX, CoordinateMask.ZY
                        If (xyzs.Count Mod 2) <> 0 Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "数值的数量必须是2的倍数。")
                            Return
                        End If
                    Case CoordinateMask.XYZ, CoordinateMask.XZY, CoordinateMask.YXZ, CoordinateMask.YZX, CoordinateMask.ZXY, CoordinateMask.ZYX
                        If (xyzs.Count Mod 3) <> 0 Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "数值的数量必须是3的倍数。")
                            Return
                        End If
                    Case CoordinateMask.X, CoordinateMask.Y, CoordinateMask.Z ' OK
                    Case Else
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的坐标掩码。")
                        Return
                End Select

                Dim pts As New List(Of Point3d)
                ' pt is declared once and the mask is fixed, so each pass writes the same
                ' coordinates and the others are never written, leaving them at 0. For example,
                ' mask Z on 5, 6 gives (0,0,5) and (0,0,6).
                Dim pt As New Point3d()
                Dim i = 0
                ' Each pass reads one group and moves i forward by the group size; the count
                ' checks above make i land exactly on Count.
                While i < xyzs.Count

                    Select Case mask

                        Case CoordinateMask.X : pt.X = xyzs(i) : i += 1
                        Case CoordinateMask.XY : pt.X = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1
                        Case CoordinateMask.XZ : pt.X = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1
                        Case CoordinateMask.XYZ : pt.X = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1
                        ' Numbers are read in mask order, so with XZY the values 1, 2, 3 set X=1,
                        ' Z=2 and Y=3, giving the point (1,3,2).
                        Case CoordinateMask.XZY : pt.X = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1

                        Case CoordinateMask.Y : pt.Y = xyzs(i) : i += 1
                        Case CoordinateMask.YX : pt.Y = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1
                        Case CoordinateMask.YZ : pt.Y = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1
                        Case CoordinateMask.YXZ : pt.Y = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1
                        Case CoordinateMask.YZX : pt.Y = xyzs(i) : i += 1 : pt.Z = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1

                        Case CoordinateMask.Z : pt.Z = xyzs(i) : i += 1
                        Case CoordinateMask.ZX : pt.Z = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1
                        Case CoordinateMask.ZY : pt.Z = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1
                        Case CoordinateMask.ZXY : pt.Z = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1
                        Case CoordinateMask.ZYX : pt.Z = xyzs(i) : i += 1 : pt.Y = xyzs(i) : i += 1 : pt.X = xyzs(i) : i += 1

                        Case Else
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的坐标掩码。")
                            Return

                    End Select

                    ' Point3d is a structure, so Add stores a copy, and later writes to pt do not
                    ' change points already in the list.
                    pts.Add(pt)

                End While

                DA.SetDataList(0, pts)

            End If

        End Sub

    End Class

    Public Class Component_PointGridRectangular_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Grid Rectangular [OBSOLETE]", "RecGrid", "Generate a rectangular grid.", "向量", "点")
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddPlaneParameter("基准平面", "P", "Base plane of point grid", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddIntegerParameter("X count", "X", "Number of steps along the plane X direction", GH_ParamAccess.item, 5)
            pManager.AddIntegerParameter("Y count", "Y", "Number of steps along the plane Y direction", GH_ParamAccess.item, 5)
            pManager.AddNumberParameter("Grid Size", "S", "点间的距离", GH_ParamAccess.item, 1.0)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddPointParameter("栅格", "G", "Resulting point grid", GH_ParamAccess.list)
            pManager.AddCurveParameter("单元", "C", "栅格单元的轮廓线", GH_ParamAccess.list)
            pManager.AddPlaneParameter("Centers", "M", "Grid cell centers", GH_ParamAccess.list)
            pManager.HideParameter(2)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

            Dim Plane As Plane = Plane.Unset
            Dim m As Integer
            Dim n As Integer
            Dim size As Double

            If Not (DA.GetData(0, Plane)) Then Return
            If Not (DA.GetData(1, m)) Then Return
            If Not (DA.GetData(2, n)) Then Return
            If Not (DA.GetData(3, size)) Then Return
            If Not (Plane.IsValid) Then Return

            ' The counts are steps on each side of the origin, not totals, so negative input is
            ' treated as its absolute value.
            m = Math.Abs(m)
            n = Math.Abs(n)

            ' Create rows and columns
            Dim grid_pts As New List(Of GH_Point)()

            ' Points run from -m to m and from -n to n steps, giving (2m+1)(2n+1) points centred
            ' on the plane origin; the defaults 5 and 5 give 121 points. j is the inner loop, so
            ' consecutive points step along the plane's Y axis.
            For i As Integer = -m To m
                For j As Integer = -n To n
                    ' Grid indices are scaled by size into plane coordinates, which PointAt maps
                    ' to world space.
                    Dim x As Double = i * size
                    Dim y As Double = j * size
                    grid_pts.Add(New GH_Point(Plane.PointAt(x, y)))
                Next
            Next
            DA.SetDataList(0, grid_pts)

            Dim cell_cls As New List(Of GH_Curve)()
            Dim cell_frm As New List(Of GH_Plane)()

            ' The loops stop one step short so that each cell's far corner is still a grid point,
            ' giving 2m by 2n cells, which is 100 with the defaults.
            For i As Integer = -m To m - 1
                For j As Integer = -n To n - 1

                    Dim hex As New Polyline()
                    hex.Add(Plane.PointAt((i + 0) * size, (j + 0) * size))
                    hex.Add(Plane.PointAt((i + 1) * size, (j + 0) * size))
                    hex.Add(Plane.PointAt((i + 1) * size, (j + 1) * size))
                    hex.Add(Plane.PointAt((i + 0) * size, (j + 1) * size))
                    ' Appending the first point again closes the four corners into a five-vertex
                    ' closed outline.
                    hex.Add(hex.First)

                    cell_cls.Add(New GH_Curve(New PolylineCurve(hex)))

                    ' Plane is a structure, so vec_t is a copy that keeps the grid's axes while
                    ' only its origin moves to the cell centre at (i+0.5, j+0.5) times size.
                    Dim vec_t As Plane = Plane
                    vec_t.Origin = Plane.PointAt((i + 0.5) * size, (j + 0.5) * size)
                    cell_frm.Add(New GH_Plane(vec_t))

                Next
            Next

            DA.SetDataList(1, cell_cls)
            DA.SetDataList(2, cell_frm)

        End Sub

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{99F1E47C-978D-468f-BB3D-A3DF44552A8E}")
            End Get
        End Property

    End Class

    Public Class Component_PointGridHexagonal_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Grid Hexagonal [OBSOLETE]", "HexGrid", "Generate a hexagonal grid of points.", "向量", "点")
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddPlaneParameter("基准平面", "P", "Base plane of point grid", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddIntegerParameter("半径", "R", "Radius (in grid cells) of the grid.", GH_ParamAccess.item, 3)
            pManager.AddNumberParameter("Grid Size", "S", "点间的距离", GH_ParamAccess.item, 1.0)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddPointParameter("栅格", "G", "Resulting point grid", GH_ParamAccess.list)
            pManager.AddCurveParameter("单元", "C", "Cell outlines of the grid", GH_ParamAccess.list)
            pManager.AddPlaneParameter("Centers", "M", "Center plane for each cell", GH_ParamAccess.list)
            pManager.HideParameter(2)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

            Dim Plane As Plane = Plane.Unset
            Dim radius As Integer
            Dim size As Double

            If Not (iData.GetData(0, Plane)) Then Return
            If Not (iData.GetData(1, radius)) Then Return
            If Not (iData.GetData(2, size)) Then Return
            If Not (Plane.IsValid) Then Return
            ' A radius of zero returns before the absolute value is taken, so there is no output
            ' at all; a negative radius is used as its absolute value.
            If radius = 0 Then Return

            radius = Math.Abs(radius)
            Dim hexs_pt As New List(Of GH_Point)
            Dim hexs_cl As New List(Of GH_Curve)
            Dim hexs_fr As New List(Of GH_Plane)

            ' The first cell is built around plane-local (0,0) and is always added, so radius 1
            ' outputs this cell only.
            Dim hex As New GH_Hexagon()
            hex.HorizontalHexagon(Plane, New Point3d(0, 0, 0), size)
            AddHexagonToLists(hex, hexs_pt, hexs_cl, hexs_fr)

            If radius > 1 Then
                ' Each further ring i places its cells along a vertical hexagon whose size is
                ' 3·(i−1)·size·tan(π/6). Since tan(π/6) ≈ 0.577, with size 1 ring 2 uses about
                ' 1.732 and ring 3 about 3.464.
                For i As Integer = 2 To radius
                    Dim hex_offset As Double = 3 * (i - 1) * size
                    Dim hex_bbox As New GH_Hexagon()
                    hex_bbox.VerticalHexagon(Plane, New Point3d(0, 0, 0), hex_offset * Math.Tan((2 / 12) * Math.PI))

                    ' Each point returned by Divide(i - 1) on the ring hexagon becomes the centre
                    ' of one cell in ring i.
                    For Each pt As Point3d In hex_bbox.Divide(i - 1)
                        Dim u As Double = Nothing
                        Dim v As Double = Nothing
                        ' ClosestParameter turns the world point into u,v on Plane, because
                        ' HorizontalHexagon takes the centre in plane coordinates.
                        Plane.ClosestParameter(pt, u, v)
                        ' The same hex object is reused, which works because AddHexagonToLists
                        ' reads its corners and plane before the next HorizontalHexagon call.
                        hex.HorizontalHexagon(Plane, New Point3d(u, v, 0), size)
                        AddHexagonToLists(hex, hexs_pt, hexs_cl, hexs_fr)
                    Next

                Next
            End If

            iData.SetDataList(0, hexs_pt)
            iData.SetDataList(1, hexs_cl)
            iData.SetDataList(2, hexs_fr)

        End Sub
        ''' <summary>
        ''' For each cell, adds its six corners as separate points, one closed outline from
        ''' Hexagon() and one base plane, so the outline and plane lists grow by one per cell and
        ''' the point list by six.
        ''' </summary>
        Protected Sub AddHexagonToLists(ByVal hex As GH_Hexagon,
                                        ByVal hex_pt As List(Of GH_Point),
                                        ByVal hex_cl As List(Of GH_Curve),
                                        ByVal hex_fr As List(Of GH_Plane))

            For i As Integer = 0 To 5
                hex_pt.Add(New GH_Point(hex(i)))
            Next
            hex_cl.Add(New GH_Curve(New PolylineCurve(hex.Hexagon())))
            hex_fr.Add(New GH_Plane(hex.BasePlane()))

        End Sub

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{8CE6A747-6D36-4bd4-8AF0-9A1081DF417D}")
            End Get
        End Property

    End Class

End Namespace
