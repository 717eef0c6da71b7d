' Builds nested planar Voronoi diagrams inside a rectangle, one generation per variable point
' input. Each generation subdivides every cell of the previous one. It uses only the points that
' fall inside that cell and bounds the new cells by the cell's outline. All solving happens in the
' 2D frame of the rectangle's plane, and AddCells maps each generation back to 3D. Input i feeds
' output i - 1, and the IGH_VariableParameterComponent members keep that pairing when the user
' inserts or removes generations.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Geometry
Imports Rhino
Imports Grasshopper.Kernel.Geometry.Delaunay
Imports Grasshopper.Kernel.Geometry.Voronoi

Public Class Component_RecursivePlanarVoronoi
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    Public Sub New()
        MyBase.New("泰森多边形组", "VorGroup",
            "计算一组自定义的嵌套泰森多边形。", "网格", "三角剖分")
    End Sub


    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{9D4854FE-70DB-4863-967B-4120D0B6D2E4}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.VoronoiRecursive_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim _boundary As Rectangle3d = Rectangle3d.Unset
        If (DA.GetData(0, _boundary)) Then
            ' A rectangle with zero width or height has no interior for cells to fill.
            If (_boundary.Width = 0 OrElse _boundary.Height = 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "边界必须有一个正面积。")
                Return
            End If

            Dim _plane As Plane = _boundary.Plane
            Dim _toPlane As Transform = Transform.Unset
            Dim _fromPlane As Transform = Transform.Unset
            Dim _cushion As Node2List = Nothing
            ' The transforms are computed once from the corners. Only _fromPlane is used later, to
            ' bring every generation back to 3D. _cushion is the rectangle outline in plane
            ' coordinates.
            TwoDUtil.MapPointsToPlane(New List(Of Point3d) From {_boundary.Corner(0), _boundary.Corner(1),
                _boundary.Corner(2), _boundary.Corner(3)}, _plane, _toPlane, _fromPlane, _cushion)

            ' Generation 0 is a single cell whose outline is the whole rectangle, so generation 1
            ' is an ordinary bounded diagram.
            Dim _g0 As New List(Of Voronoi.Cell2) From {New Voronoi.Cell2(New Node2, _cushion)}

            For i As Integer = 1 To Params.Input.Count - 1
                Dim _input As New List(Of Point3d)
                ' An unconnected or empty generation is skipped: its output is not set and _g0
                ' stays the same, so the next generation subdivides the older cells.
                If (DA.GetDataList(i, _input) AndAlso _input.Count <> 0) Then
                    Dim nodes As Node2List = Nothing
                    ' Points go onto the same plane as the boundary, so their 2D coordinates match
                    ' the cell outlines.
                    TwoDUtil.MapPointsToPlane(_input, _plane, Nothing, Nothing, nodes)

                    Dim next_g As New List(Of Voronoi.Cell2)
                    For j As Integer = 0 To _g0.Count - 1
                        Dim r2 As New Region2(_g0(j).C)
                        Dim lnodes As Node2List = New Node2List

                        For k As Integer = 0 To nodes.Count - 1
                            ' Claimed points are set to Nothing, so a point on a shared edge goes
                            ' only to the first cell that contains it and no point is used twice.
                            ' Points outside every cell are dropped.
                            If (nodes(k) IsNot Nothing AndAlso r2.Contains(nodes(k))) Then
                                lnodes.Append(nodes(k))
                                nodes(k) = Nothing
                            End If
                        Next

                        Dim cells As List(Of Voronoi.Cell2)
                        ' Below 20 points the brute-force solver is used. Larger sets first build
                        ' Delaunay connectivity at a tenth of the document tolerance. For example,
                        ' 5 points in a parent cell take the brute-force branch and 50 take the
                        ' Delaunay branch.
                        If (lnodes.Count < 20) Then
                            cells = Voronoi.Solver.Solve_BruteForce(lnodes, _g0(j).C)
                        Else
                            Dim _connectivity As Connectivity = Delaunay.Solver.Solve_Connectivity(lnodes, GH_Component.DocumentTolerance * 0.1, True)
                            cells = Voronoi.Solver.Solve_Connectivity(lnodes, _connectivity, _g0(j).C)
                        End If

                        ' A failed parent cell only raises a warning; its area gets no children,
                        ' so later generations also leave that area empty.
                        If (cells Is Nothing) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"第{i}层局部图无法被解算。")
                        Else
                            next_g.AddRange(cells)
                        End If
                    Next

                    AddCells(DA, next_g, _fromPlane, i - 1)
                    ' The new cells become the parents for the next generation.
                    _g0 = next_g
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Converts one generation's cells to 3D curves and writes them to output parameterIndex. Null
    ''' cells and cells without a polyline stay as null entries, so the list length equals the cell
    ''' count.
    ''' </summary>
    Private Sub AddCells(DA As IGH_DataAccess, cells As List(Of Voronoi.Cell2), map As Transform, parameterIndex As Integer)
        Dim r As New List(Of GH_Curve)

        For i As Integer = 0 To cells.Count - 1
            If (cells(i) Is Nothing) Then
                r.Add(Nothing)
            Else
                Dim p As Polyline = cells(i).ToPolyline()
                If (p Is Nothing) Then
                    r.Add(Nothing)
                Else
                    p.Transform(map)

                    Dim c As New PolylineCurve(p)
                    r.Add(New GH_Curve(c))
                End If
            End If
        Next

        DA.SetDataList(parameterIndex, r)
    End Sub

#Region "Parameters"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddRectangleParameter("边界", "B", "图边界", GH_ParamAccess.item, New Rectangle3d(Plane.WorldXY, New Interval(-10, 10), New Interval(-10, 10)))
        pManager.AddPointParameter("第1代", "G1", "第1代的点", GH_ParamAccess.list)
        pManager.AddPointParameter("第2代", "G2", "第2代的点", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddCurveParameter("图1", "D1", "第1代泰森多边形", GH_ParamAccess.list)
        pManager.AddCurveParameter("图2", "D2", "第2代泰森多边形", GH_ParamAccess.list)
        VariableParameterMaintenance()
    End Sub

    ''' <summary>
    ''' Outputs are added together with inputs, so only inputs can be inserted, and never before the
    ''' boundary at index 0.
    ''' </summary>
    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        If (side = GH_ParameterSide.Output) Then Return False
        If (index = 0) Then Return False
        Return True
    End Function
    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        If (side = GH_ParameterSide.Output) Then Return False
        If (index = 0) Then Return False
        ' Keeps at least one generation input besides the boundary.
        If (Params.Input.Count <= 2) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' CanInsertParameter permits only input insertions. The paired output goes in at index - 1 so
    ''' that input i keeps feeding output i - 1; inserting at index 2 among B, G1, G2 adds an output
    ''' at index 1.
    ''' </summary>
    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        Dim param As New Param_Curve()
        Params.RegisterOutputParam(param, index - 1)
        Return New Param_Point()
    End Function
    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        If (side = GH_ParameterSide.Output) Then Return False
        If (index = 0) Then Return False
        ' Removing input index drops output index - 1, which preserves the input-to-output
        ' pairing.
        Params.UnregisterOutputParameter(Params.Output(index - 1))
        Return True
    End Function

    ''' <summary>
    ''' Renumbers after every insert or remove. For example, with inputs B, G1, G2 and a new input
    ''' at index 2, the inputs become G1, G2, G3 and the outputs D1, D2, D3. Generation inputs are
    ''' optional, so unconnected ones are simply skipped by SolveInstance.
    ''' </summary>
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
        For i As Integer = 1 To Params.Input.Count - 1
            Dim param As IGH_Param = Params.Input(i)
            param.Name = $"第{i}代"
            param.NickName = $"G{i}"
            param.Description = $"第{i}代的点"
            param.MutableNickName = False
            param.Optional = True
            param.Access = GH_ParamAccess.list
        Next

        For i As Integer = 0 To Params.Output.Count - 1
            Dim param As IGH_Param = Params.Output(i)
            param.Name = $"图{i + 1}"
            param.NickName = $"D{i + 1}"
            param.Description = $"第{i + 1}代的泰森多边形"
            param.MutableNickName = False
            param.Access = GH_ParamAccess.list
        Next
    End Sub
#End Region
End Class
