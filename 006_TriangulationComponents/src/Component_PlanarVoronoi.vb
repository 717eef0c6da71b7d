' Builds a planar Voronoi diagram from a list of points and outputs one closed curve per cell.
' SolveInstance maps the points into 2D coordinates of a plane, drops duplicate nodes and builds a
' rectangular boundary. The plane is the one supplied, the boundary rectangle's plane, or left
' Unset. The boundary comes from the optional rectangle via RectanglePlaneBoundary or from the
' nodes' bounding box. The cells are then solved by brute force or through Delaunay connectivity,
' turned into polylines (or rounded polycurves when a radius is given) and mapped back to world
' space. The m_brute_force flag is toggled from the context menu, shown as the component message,
' and stored with the document through Write and Read.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Geometry.Delaunay
Imports Grasshopper.Kernel.Geometry.Voronoi
Imports Grasshopper.Kernel.Types
Imports Rhino.Collections
Imports Rhino.Geometry

Public Class Component_PlanarVoronoi
      Inherits GH_Component
#Region "attributes"
      ''' <summary>
      ''' When True, the brute-force solver is used whatever the point count; the value is saved
      ''' with the document and mirrored in Message by UpdateMessage.
      ''' </summary>
      Protected m_brute_force As Boolean = False
#End Region

#Region "constructor"
      Public Sub New()
            MyBase.New("泰森多边形", "泰森多边形", "一组点的平面泰森多边形", "网格", "三角剖分")
            ' Sets Message from the initial flag so the label is right before any toggle or file
            ' read.
            UpdateMessage()
      End Sub
#End Region

#Region "component hardware"
      Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddPointParameter("点", "P", "用于泰森多边形的点", GH_ParamAccess.list)
            pManager.AddNumberParameter("半径", "R", "(可选)单元半径", GH_ParamAccess.item)
            pManager.AddRectangleParameter("边界", "B", "(可选)图的外包边界", GH_ParamAccess.item)
            pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若未提供，则使用最拟合平面。", GH_ParamAccess.item)
            ' Radius, boundary and plane may stay empty; SolveInstance then works with a sentinel
            ' radius, an Unset rectangle and an Unset plane.
            pManager(1).Optional = True
            pManager(2).Optional = True
            pManager(3).Optional = True
      End Sub
      Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("单元", "C", "此泰森多边形的单元", GH_ParamAccess.list)
      End Sub

      Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim pts As New List(Of GH_Point)()
            If (Not DA.GetDataList(Of GH_Point)(0, pts)) Then
                  Return
            End If
            ' Nulls are removed before counting, so a list holding only nulls ends at the warning
            ' below.
            pts = DA.Util_RemoveNullRefs(pts)
            If (pts.Count = 0) Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "用于泰森多边形的点不足。你至少需要一个。")
                  Return
            End If

            ' Double.MaxValue is the "no radius" sentinel; if input 1 supplies nothing it stays,
            ' and the curve loop then emits sharp polylines instead of rounded polycurves.
            Dim radius As Double = Double.MaxValue
            DA.GetData(Of Double)(1, radius)
            ' Any supplied radius below document tolerance, including zero and negatives, is
            ' clamped up to the tolerance and the solve continues with a remark.
            If (radius < GH_Component.DocumentTolerance()) Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "半径太小。")
                  radius = GH_Component.DocumentTolerance()
            End If

            Dim bounds As Rectangle3d = Rectangle3d.Unset
            DA.GetData(Of Rectangle3d)(2, bounds)
            ' An absent rectangle stays Unset and is invalid, so only a supplied one is checked; a
            ' degenerate one aborts the solve.
            If (bounds.IsValid) Then
                  If (bounds.Width <= 0.0 OrElse bounds.Height <= 0.0) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "边界矩形必须具有非零的宽度和高度")
                        Return
                  End If
            End If

            Dim plane As Plane = Plane.Unset
            DA.GetData(Of Plane)(3, plane)
            ' Without a valid plane input, a valid boundary rectangle supplies its own plane, so
            ' rectangle and points share one 2D frame; with neither, Unset is passed on to
            ' MapPointsToPlane.
            If (Not plane.IsValid = True _
                            AndAlso bounds.IsValid = True) Then
                  plane = bounds.Plane
            End If

            Dim world_to_plane As New Transform()
            Dim plane_to_world As New Transform()
            Dim nodes As Node2List = Nothing
            ' Produces the 2D nodes plus both transforms; plane_to_world is kept to return the
            ' finished curves to world space.
            If (Not TwoDUtil.MapPointsToPlane(pts, plane, world_to_plane, plane_to_world, nodes)) Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, TwoDUtil.LastError)
                  Return
            End If
            ' Duplicates are set to null in place rather than removed, so node count and positions
            ' stay unchanged and the solvers see null slots.
            Dim duplicates As Integer = nodes.NullifyDuplicates()
            If (duplicates > 0) Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, duplicates & "个重复点被发现。它们将在解决方案中被忽略。")
            End If

            ' Create boundary
            Dim boundary As Node2List = Nothing
            ' The plane is valid here whenever bounds is valid, because of the substitution above.
            If (bounds.IsValid = True) Then
                  boundary = RectanglePlaneBoundary(bounds, plane)
            End If
            ' Fallback when no rectangle was given: a four-corner box from nodes.BoundingBox,
            ' listed from (x0,y0) to (x1,y0), (x1,y1) and (x0,y1).
            If (boundary Is Nothing) Then
                  Dim x0 As Double = 0.0, x1 As Double = 0.0, y0 As Double = 0.0, y1 As Double = 0.0
                  nodes.BoundingBox(2.0, False, x0, x1, y0, y1)
                  boundary = New Node2List()
                  boundary.Append(New Node2(x0, y0))
                  boundary.Append(New Node2(x1, y0))
                  boundary.Append(New Node2(x1, y1))
                  boundary.Append(New Node2(x0, y1))
            End If

            Dim cells As List(Of Cell2) = Nothing
            ' The brute-force solver runs when forced by the menu flag or when there are fewer
            ' than 20 nodes; otherwise a Delaunay connectivity is solved first and the Voronoi
            ' cells are derived from it. Both paths take the boundary's internal node list as the
            ' outer region.
            If (m_brute_force OrElse nodes.Count < 20) Then
                  cells = Voronoi.Solver.Solve_BruteForce(nodes, boundary.InternalList)
            Else
                  Dim connectivity As Connectivity = Delaunay.Solver.Solve_Connectivity(nodes, 0.001, True)
                  cells = Voronoi.Solver.Solve_Connectivity(nodes, connectivity, boundary.InternalList)
            End If

            ' Null means the chosen solver produced no result; no output is set at all.
            If (cells Is Nothing) Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "泰森多边形无法被解算。")
                  Return
            End If

            Dim crv As New List(Of GH_Curve)()
            For i As Integer = 0 To (cells.Count) - 1
                  ' Null or degenerate cells with fewer than two corners still add a null entry,
                  ' so the output keeps one item per cell in the order of cells.
                  If (cells(i) Is Nothing OrElse cells(i).C.Count < 2) Then
                        crv.Add(Nothing)
                  ElseIf (radius = Double.MaxValue) Then
                        Dim polyline As Polyline = cells(i).ToPolyline()
                        If (polyline Is Nothing) Then
                              crv.Add(Nothing)
                        Else
                              Dim polyline_curve As New PolylineCurve(polyline)
                              crv.Add(New GH_Curve(polyline_curve))
                        End If
                  Else
                        Dim polycurve As PolyCurve = cells(i).ToPolyCurve(radius)
                        If (polycurve Is Nothing) Then
                              crv.Add(Nothing)
                        Else
                              crv.Add(New GH_Curve(polycurve))
                        End If
                  End If
            Next

            ' Curves are built in the plane's 2D coordinates, so each non-null one is moved back
            ' with plane_to_world; null entries are skipped but stay in the list.
            For i As Integer = 0 To (crv.Count) - 1
                  If (crv(i) Is Nothing = False) Then
                        crv(i).Value.Transform(plane_to_world)
                  End If
            Next
            DA.SetDataList(0, crv)
      End Sub
#End Region

#Region "methods"
      ''' <summary>
      ''' Converts the rectangle's four corners, in Corner(0) to Corner(3) order, into (s,t)
      ''' parameters of the plane through ClosestParameter, giving a boundary in that plane's 2D
      ''' coordinates.
      ''' </summary>
      Public Shared Function RectanglePlaneBoundary(bounds As Rectangle3d, plane As Plane) As Node2List
            Dim node2list As New Node2List()
            node2list.Capacity = 4

            Dim ss As Double, tt As Double
            For i As Integer = 0 To 3
                  plane.ClosestParameter(bounds.Corner(i), ss, tt)
                  node2list.Append(New Node2(ss, tt))
            Next
            Return node2list
      End Function

      ''' <summary>
      ''' A null message hides the label, so text shows only while brute force is forced.
      ''' </summary>
      Private Sub UpdateMessage()
            If (m_brute_force) Then
                  Message = "暴力(&B)"
            Else
                  Message = Nothing
            End If
      End Sub
#End Region


#Region "properties"
      Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                  Return GH_Exposure.secondary
            End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                  ' Saved documents find the component by this GUID, so it must stay fixed.
                  Return New Guid("{A4011BE0-1C91-45BD-8280-17DD3A9F46F1}")
            End Get
      End Property

      Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                  Return My.Resources.Voronoi_24x24
            End Get
      End Property
#End Region

#Region "methods"
      Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
            MyBase.AppendAdditionalComponentMenuItems(menu)
            ' The item is drawn checked while m_brute_force is True; clicking it calls
            ' BruteForce_Clicked.
            GH_DocumentObject.Menu_AppendItem(menu, "暴力(&B)", New EventHandler(AddressOf BruteForce_Clicked),
                                              True, m_brute_force)
      End Sub

      Private Sub BruteForce_Clicked(sender As Object, e As EventArgs)
            m_brute_force = Not m_brute_force
            UpdateMessage()
            ' Toggling changes the solver path, so the solution is expired and recomputed at once.
            ExpireSolution(True)
      End Sub

#End Region

#Region "(de)serialization"
      Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' The flag is written before the base data, under the key that Read looks for.
            writer.SetBoolean("BruteForceOverride", m_brute_force)
            Return MyBase.Write(writer)
      End Function

      Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Reset first so a file without the key loads with brute force off instead of keeping
            ' the current value.
            m_brute_force = False
            If (reader.ItemExists("BruteForceOverride")) Then
                  m_brute_force = reader.GetBoolean("BruteForceOverride")
            End If
            UpdateMessage()
            Return MyBase.Read(reader)
      End Function
#End Region

End Class
