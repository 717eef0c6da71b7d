' Computes nested Voronoi diagrams over successive generations of points lying in one plane. The
' first generation's points fix an outer box. Within the loop, each generation's points are mapped
' to the plane, split among the current regions by containment and solved separately inside each
' region. The resulting cells go to that generation's output and become the regions for the next
' generation. Input 0 is the plane and every later input is a generation, so the output index is
' the input index minus one. The IGH_VarParamComponent members let generations be added after G2
' and keep names and the output count in step with the inputs.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Geometry.Delaunay
Imports Grasshopper.Kernel.Geometry.Voronoi
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

''' <summary>
''' Hidden exposure keeps the component off the tabs, while its GUID still lets existing documents
''' load it.
''' </summary>
<Obsolete()>
Public Class Component_RecursivePlanarVoronoi_OBSOLETE
      Inherits GH_Component
      Implements IGH_VarParamComponent

#Region "constructor"
      Public Sub New()
            MyBase.New("泰森多边形组", "VorGroup", "计算一组自定义的嵌套泰森多边形。", "网格", "三角剖分")
      End Sub
#End Region

#Region "properties"
      Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                  Return GH_Exposure.hidden
            End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                  Return New Guid("{AB454A50-DEBF-46d1-9BD1-82648416A802}")
            End Get
      End Property

      Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                  Return My.Resources.VoronoiRecursive_24x24
            End Get
      End Property
#End Region

#Region "component hardware"
      Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            ' The plane defaults to WorldXY, so only the generation inputs can really be empty.
            pManager.AddPlaneParameter("平面", "P", "Plane for diagram", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddPointParameter("第1代", "G1", "第1代的点", GH_ParamAccess.list)
            pManager.AddPointParameter("第2代", "G2", "第2代的点", GH_ParamAccess.list)
            pManager(1).Optional = True
            pManager(2).Optional = True
      End Sub
      Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("图1", "D1", "第1代泰森多边形", GH_ParamAccess.list)
            pManager.AddCurveParameter("图2", "D2", "第2代泰森多边形", GH_ParamAccess.list)
      End Sub

      Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim pl As Plane = Plane.Unset
            If (Not DA.GetData(Of Plane)(0, pl)) Then
                  Return
            Else
                  Dim pts As New List(Of GH_Point)()
                  ' Generation 1 is read here only to size the outer box; the loop below reads it
                  ' again at i = 1 and solves it.
                  If (Not DA.GetDataList(Of GH_Point)(1, pts)) Then
                        Exit Sub
                  ElseIf (DA.Util_CountNullRefs(pts) > 0) Then
                        pts = DA.Util_RemoveNullRefs(pts)
                  End If
                  If (pts.Count = 0) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning,  _
                                          "Insufficient points for Voronoi solution, you need at least 1")
                        Return
                  End If
                  Dim nodes As Node2List = Nothing
                  Dim toView As New Transform()
                  Dim toWorld As New Transform()

                  ' Map nodes to a plane
                  If (Not TwoDUtil.MapPointsToPlane(pts, pl, toView, toWorld, nodes)) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, TwoDUtil.LastError)
                        Return
                  End If

                  ' Max box
                  Dim x0 As Double = 0.0, x1 As Double = 0.0, y0 As Double = 0.0, y1 As Double = 0.0
                  ' The box around generation 1 becomes the single starting region, its corners
                  ' listed from (x0,y0) round to (x0,y1).
                  If (Not nodes.BoundingBox(2.0, False, x0, x1, y0, y1)) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boundingbox could not be solved")
                        Return
                  End If

                  Dim max_box As New Node2List()
                  max_box.Append(New Node2(x0, y0))
                  max_box.Append(New Node2(x1, y0))
                  max_box.Append(New Node2(x1, y1))
                  max_box.Append(New Node2(x0, y1))
                  ' boxes holds the regions for the current generation; it starts as the outer box
                  ' and, after each solved generation, is replaced by that generation's cells.
                  Dim boxes As New List(Of Node2List)()
                  boxes.Add(max_box)

                  ' Loop over the grouped points
                  Dim i As Integer=1
                  ' Runs from input 1 to the last input, including generations added through the
                  ' variable-parameter members.
                  Do While i<= Params.Input.Count-1
                        Dim cells As New List(Of Cell2)()
                        ' pts is reused, so it is emptied before the next generation is read.
                        pts.Clear()

                        ' Get the current generation of points to solve for
                        If (DA.GetDataList(Of GH_Point)(i, pts)) Then
                              pts = DA.Util_RemoveNullRefs(pts)
                              ' A generation holding only nulls stops the whole solve; outputs
                              ' already set for earlier generations remain, later ones get
                              ' nothing.
                              If (pts.Count = 0) Then
                                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning,  _
                                                      "Insufficient points for voronoi diagram.")
                                    Return
                              End If

                              ' Map the points to a plane
                              nodes = Nothing
                              If (Not TwoDUtil.MapPointsToPlane(pts, pl, toView, toWorld, nodes)) Then
                                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, TwoDUtil.LastError)
                                    Return
                              End If
                              If (nodes Is Nothing OrElse nodes.Count = 0) Then
                                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient points for Voronoi diagram")
                                    Return
                              End If

                              ' Find the points that belong to each regions, (draw a line around the points)
                              Dim p As Integer=0
                              ' Each node goes to the first region that contains it and is then
                              ' nulled in nodes, so a point on a shared edge is used once; points
                              ' outside every region are left out.
                              Do While p <= boxes.Count-1
                                    Dim region As New Region2(boxes(p))
                                    Dim local As New Node2List()
                                    Dim n As Integer=0
                                    Do While n <= nodes.Count-1
                                          If (nodes(n) IsNot Nothing AndAlso region.Contains(nodes(n))) Then
                                                local.Append(nodes(n))
                                                nodes(n) = Nothing
                                          End If
                                          n += 1
                                    Loop

                                    ' Now compute the local diagram for these points
                                    Dim local_cells As List(Of Cell2)
                                    ' Fewer than 20 local points use brute force; otherwise
                                    ' Delaunay connectivity, with one tenth of the document
                                    ' tolerance, feeds the Voronoi solver. Either way the region's
                                    ' own corner list bounds the local solve.
                                    If (local.Count < 20) Then
                                          local_cells = Voronoi.Solver.Solve_BruteForce(local, boxes(p))
                                    Else
                                          Dim connectivity As Connectivity =Delaunay.Solver.Solve_Connectivity(local, 0.1 * GH_Component.DocumentTolerance(), True)
                                          local_cells = Voronoi.Solver.Solve_Connectivity(local, connectivity, boxes(p))
                                    End If
                                    ' A failed region only adds a remark; the other regions' cells
                                    ' are still collected, so the generation's output simply lacks
                                    ' that region.
                                    If (local_cells Is Nothing) Then
                                          AddRuntimeMessage(GH_RuntimeMessageLevel.Remark,  _
                                                            "Local diagram could not be solved")
                                    Else
                                          cells.AddRange(local_cells)
                                          local_cells = Nothing
                                    End If
                                    p += 1
                              Loop

                              ' Turn these cells into the cached display points for this param
                              AddCells(DA, cells, toWorld, i - 1)
                              ' Regions are replaced only after the cells are written; every
                              ' non-null cell's corner list becomes a region for the next
                              ' generation.
                              boxes.Clear()

                              ' Each cell defines a potential new segregated area
                              For Each c As Cell2 In cells
                                    If (c IsNot Nothing) Then
                                          boxes.Add(New Node2List(c.C))
                                    End If
                              Next
                        End If
                        i += 1
                  Loop
            End If
      End Sub
#End Region

      ''' <summary>
      ''' Turns cells into curves mapped to world space with map and writes them to one output. Null
      ''' cells, or cells without a polyline, add null entries so the list keeps one item per cell.
      ''' </summary>
      Private Overloads Sub AddCells(DA As IGH_DataAccess, cells As List(Of Cell2),
                                       map As Transform, out_param_index As Integer)
            Dim crv As New List(Of GH_Curve)()
            For i As Integer = 0 To (cells.Count) - 1
                  If (cells(i) Is Nothing) Then
                        crv.Add(Nothing)
                  Else
                        Dim polyline As Polyline = cells(i).ToPolyline()
                        If (polyline Is Nothing) Then
                              crv.Add(Nothing)
                        Else
                              ' The polyline is transformed before it is wrapped in a curve, so
                              ' the output is already in world space.
                              polyline.Transform(map)
                              Dim polyline_curve As New PolylineCurve(polyline)
                              crv.Add(New GH_Curve(polyline_curve))
                        End If
                  End If
            Next
            DA.SetDataList(out_param_index, crv)
      End Sub


#Region "IGH_VarParamComponent Members"

      Public ReadOnly Property IsInputVariable() As Boolean Implements IGH_VarParamComponent.IsInputVariable
            Get
                  ' Users may add or remove inputs but not outputs; the outputs are kept in step
                  ' by ParametersModified instead.
                  Return True
            End Get
      End Property

      Public ReadOnly Property IsOutputVariable() As Boolean Implements IGH_VarParamComponent.IsOutputVariable
            Get
                  Return False
            End Get
      End Property

      Public Function IsVariableParam(e As Grasshopper.Kernel.GH_VarParamEventArgs) As Boolean  _
                Implements Grasshopper.Kernel.IGH_VarParamComponent.IsVariableParam
            ' Only input positions past index 2 answer True, so the plane, G1 and G2 stay fixed.
            Return((e.Side = GH_VarParamSide.Input) AndAlso (e.Index > 2))
      End Function

      Public Function ConstructVariable(e As Grasshopper.Kernel.GH_VarParamEventArgs) As IGH_Param  _
                Implements Grasshopper.Kernel.IGH_VarParamComponent.ConstructVariable
            ' Each added generation is an optional list of points named after its index; for
            ' example, index 3 gives nickname "G3".
            Dim p As New Param_Point()
            p.Name = "Generation " & e.Index
            p.NickName = "G" & e.Index.ToString()
            p.Description = "Points in generation " & e.Index
            p.Optional = True
            p.Access = GH_ParamAccess.list
            Return p
      End Function

      Public Sub ManagerConstructed(side As Grasshopper.Kernel.GH_VarParamSide,
                                    manager As Grasshopper.GUI.GH_VariableParameterManager)  _
                Implements Grasshopper.Kernel.IGH_VarParamComponent.ManagerConstructed
            Dim n As New GH_IncrementalParamNameConstructor("G{0}", 0)
            manager.NameConstructor = n
      End Sub

      Public Sub ParametersModified(side As Grasshopper.Kernel.GH_VarParamSide)  _
                Implements Grasshopper.Kernel.IGH_VarParamComponent.ParametersModified
            ' After any change, this renames every generation input by position. It also adds a
            ' curve output for any generation lacking one, so input i pairs with output i - 1.
            For i As Integer = 1 To (Params.Input.Count) - 1
                  Params.Input(i).Name = "Generation " & i
                  Params.Input(i).NickName = "G" & i
                  Params.Input(i).Description = "Point in generation " & i
                  Params.Input(i).Access = GH_ParamAccess.list
                  Params.Input(i).Optional = True

                  If (i - 1 >= Params.Output.Count) Then
                        Dim param As New Param_Curve()
                        param.Name = "Diagram " & i
                        param.NickName = "D" & i
                        param.Description = "Voronoi diagram for generation " & i & " points"
                        param.Access = GH_ParamAccess.list
                        Params.RegisterOutputParam(param)
                  End If
            Next
            ' Removes surplus outputs from the end down to index Input.Count - 1, leaving one per
            ' generation. For example, 4 inputs (plane plus 3 generations) and 5 outputs remove
            ' indices 4 and 3 and leave D1 to D3. Stepping backward keeps the indices still to
            ' visit valid.
            For k As Integer = (Params.Output.Count) - 1 To (Params.Input.Count) - 1 Step -1
                  Params.UnregisterOutputParameter(Params.Output(k))
            Next
      End Sub

#End Region
End Class
