' Pulls a point onto a list of geometry in two components: an older, hidden one that takes the
' closest-only choice as a boolean input, and a current one that keeps it in m_closest. In the
' current one the choice is toggled from the context menu and saved by Write and Read. Setting it
' also switches both outputs between item and list access, so that SetData or SetDataList in
' SolveInstance matches the output shape. In closest mode each geometry's closest point is
' measured and only the nearest one is kept. Otherwise every geometry yields one point and
' distance, in input order.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace PointComponents
  Partial Public Class Component_PullPoint_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("拉回点", "Pull", "将点拉回至各种几何图形。", _
                 "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要用来搜索的点", GH_ParamAccess.item)
      pManager.AddGeometryParameter("几何体", "G", "拉回至的几何体", GH_ParamAccess.list)
      pManager.AddBooleanParameter("最相近", "C", "Only return the closest pull", GH_ParamAccess.item, True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("最相近点", "P", "[G]上离[P]最相近的点", GH_ParamAccess.item)
      pManager.AddNumberParameter("距离", "D", "[P]和其在[G]上的投影之间的距离", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim pt As New Point3d(Point3d.Unset)
      Dim closest As Boolean
      Dim gi As New List(Of IGH_GeometricGoo)()
      If Not DA.GetData(0, pt) Then Return
      ' The boolean is read before the geometry list, so a missing flag ends the solve before any
      ' geometry is collected.
      If Not DA.GetData(2, closest) Then Return
      If Not DA.GetDataList(1, gi) Then Return

      If Not pt.IsValid Then Return
      If gi.Count = 0 Then Return

      If closest Then
        ' Sift through the supplied objects and find the closest point
        ' on each geometry. If the new point is closer than anything so far,
        ' save it.
        Dim distance As Double = Double.MaxValue
        Dim cpt As New Point3d(Point3d.Unset)
        ' Null items and invalid results from ClosestPoint are skipped rather than treated as
        ' failures, so one bad geometry does not stop the search.
        For Each goo As IGH_GeometricGoo In gi
          If goo Is Nothing Then Continue For
          Dim p As Point3d = ClosestPoint(pt, goo)
          If Not p.IsValid Then Continue For
          Dim d As Double = pt.DistanceTo(p)
          ' The comparison is strict, so on equal distances the geometry that comes first in the
          ' list wins.
          If d < distance Then
            distance = d
            cpt = p
          End If
        Next

        ' distance is still MaxValue only when no geometry gave a valid point, for example when
        ' every item is null. Both outputs are then set to Nothing.
        If distance = Double.MaxValue Then
          DA.SetData(0, Nothing)
          DA.SetData(1, Nothing)
          Return
        End If

        DA.SetData(0, cpt)
        DA.SetData(1, distance)
      Else
        ' Nulls are added as placeholders so that output item k always belongs to geometry k. For
        ' example, geometry [curve, null, brep] gives points [p0, null, p2].
        Dim pts As New List(Of GH_Point)()
        Dim ds As New List(Of GH_Number)()
        For Each goo As IGH_GeometricGoo In gi
          If goo Is Nothing Then
            pts.Add(Nothing)
            ds.Add(Nothing)
          Else
            Dim p As Point3d = ClosestPoint(pt, goo)
            If Not p.IsValid Then
              pts.Add(Nothing)
              ds.Add(Nothing)
            Else
              Dim d As Double = pt.DistanceTo(p)

              pts.Add(New GH_Point(p))
              ds.Add(New GH_Number(d))
            End If
          End If
        Next
        DA.SetDataList(0, pts)
        DA.SetDataList(1, ds)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.GenericClosestPoint_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CF3A0865-4882-46bd-91A1-D512ACF95BE4}")
      End Get
    End Property
  End Class

  Partial Public Class Component_PullPoint
    Inherits GH_Component

    ''' <summary>
    ''' The default True matches the default used in Read and the item access the outputs are
    ''' registered with.
    ''' </summary>
    Private m_closest As Boolean = True

    Public Sub New()
      MyBase.New("拉回点", "Pull", "将点拉回至各种几何图形。", _
                 "向量", "点")
      ' Sets the canvas message to the default mode before any file is read. It reads the field,
      ' which is already initialised.
      UpdateMessage()
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要用来搜索的点", GH_ParamAccess.item)
      pManager.AddGeometryParameter("几何体", "G", "拉回至的几何体", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("最相近点", "P", "[G]上离[P]最相近的点", GH_ParamAccess.item)
      pManager.AddNumberParameter("距离", "D", "[P]和其在[G]上的投影之间的距离", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Unlike the older class, there is no closest input here; the mode comes only from
    ''' ClosestOnly.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim pt As New Point3d(Point3d.Unset)
      Dim gi As New List(Of IGH_GeometricGoo)()
      If Not DA.GetData(0, pt) Then Return
      If Not DA.GetDataList(1, gi) Then Return

      If Not pt.IsValid Then Return
      If gi.Count = 0 Then Return

      If ClosestOnly Then
        ' Sort through the supplied objects and find the closest point
        ' on each geometry. If the new point is closer than anything so far,
        ' save it.
        Dim distance As Double = Double.MaxValue
        Dim cpt As New Point3d(Point3d.Unset)
        For Each goo As IGH_GeometricGoo In gi
          Dim p As Point3d = ClosestPoint(pt, goo)
          If Not p.IsValid Then Continue For

          Dim d As Double = pt.DistanceTo(p)
          If d < distance Then
            distance = d
            cpt = p
          End If
        Next

        ' If we didn't find anything, don't waste processor time and
        ' skip to the end
        If distance = Double.MaxValue Then
          DA.SetData(0, Nothing)
          DA.SetData(1, Nothing)
          Return
        End If

        DA.SetData(0, cpt)
        DA.SetData(1, distance)
      Else
        Dim pts As New List(Of GH_Point)()
        Dim ds As New List(Of GH_Number)()
        For Each goo As IGH_GeometricGoo In gi
          If goo Is Nothing Then
            pts.Add(Nothing)
            ds.Add(Nothing)
          Else
            Dim p As Point3d = ClosestPoint(pt, goo)
            If Not p.IsValid Then
              pts.Add(Nothing)
              ds.Add(Nothing)
            Else
              Dim d As Double = pt.DistanceTo(p)

              pts.Add(New GH_Point(p))
              ds.Add(New GH_Number(d))
            End If
          End If
        Next
        DA.SetDataList(0, pts)
        DA.SetDataList(1, ds)
      End If
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
      ' The check mark mirrors ClosestOnly, so the menu always shows the mode that is active.
      Dim item As System.Windows.Forms.ToolStripMenuItem = Menu_AppendItem(menu, "仅最相近(&C)", New EventHandler(AddressOf Menu_ClosestOnlyClicked), True, ClosestOnly)
      item.ToolTipText = "只将点拉到最相近的对象"
    End Sub

    Private Sub Menu_ClosestOnlyClicked(ByVal sender As Object, ByVal e As EventArgs)
      ' Undo is recorded before the flag flips, so undoing restores the previous mode.
      RecordUndoEvent("仅最相近")
      ClosestOnly = Not ClosestOnly
      ' Recomputes at once because the output shape and content depend on the mode.
      ExpireSolution(True)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.GenericClosestPoint_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{902289DA-28DC-454B-98D4-B8F8AA234516}")
      End Get
    End Property

    ''' <summary>
    ''' The setter keeps three things in step: the field, the message and the output access. Item
    ''' access pairs with the single SetData calls, and list access pairs with SetDataList.
    ''' </summary>
    Public Property ClosestOnly() As Boolean
      Get
        Return m_closest
      End Get
      Set(ByVal value As Boolean)
        m_closest = value
        UpdateMessage()

        If m_closest Then
          For Each param As IGH_Param In Params.Output
            param.Access = GH_ParamAccess.item
          Next
        Else
          For Each param As IGH_Param In Params.Output
            param.Access = GH_ParamAccess.list
          Next
        End If
      End Set
    End Property

    Private Sub UpdateMessage()
      If ClosestOnly Then
        Message = "最相近"
      Else
        Message = "All"
      End If
    End Sub

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      ' The key must match the one in Read. The flag is written alongside the base component data.
      writer.SetBoolean("ClosestOnly", ClosestOnly)
      Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim closest As Boolean = True
      ' If the key is absent, closest stays True, so files without it open in closest-only mode.
      ' Assigning through the property also reapplies the message and output access.
      reader.TryGetBoolean("ClosestOnly", closest)
      ClosestOnly = closest

      Return MyBase.Read(reader)
    End Function
  End Class
End Namespace
