' Converts a point into polar angles and a radius relative to a plane, the reverse of building a
' point from polar coordinates. m_planeUp selects whether the vertical angle is an elevation from
' the plane or an angle from its Z axis. The context menu toggles it with an undo record and a
' recompute. UpdateMessage shows the current mode on the component, and Write and Read persist it,
' with pole up as the default.
Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_PointPolarReverse
      Inherits GH_Component

    ''' <summary>
    ''' True means the vertical angle is measured from the plane, False means from its Z axis. It is
    ''' set to True in the constructor and again before each Read.
    ''' </summary>
    Private m_planeUp As Boolean

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PolarPointReverse_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{61647BA2-31EB-4921-9632-DF81E3286F7D}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("至极坐标", "Polar", "将空间点转换为平面极坐标。", "向量", "点")
      m_planeUp = True
      ' The message is set at construction so the label matches the default mode before any toggle
      ' or file load.
      UpdateMessage()
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要转换的空间点", GH_ParamAccess.item)
      pManager.AddPlaneParameter("系统", "S", "定义极坐标空间的平面", GH_ParamAccess.item, Plane.WorldXY)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("Φ", "P", "平面角度(弧度)(逆时针方向且始于平面 X 轴)", GH_ParamAccess.item)
      pManager.AddNumberParameter("Φ", "T", "垂直角度(弧度)", GH_ParamAccess.item)
      pManager.AddNumberParameter("半径", "R", "坐标系原点和点之间的距离", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim pt As Point3d = Point3d.Unset
      Dim plane As Plane = Plane.Unset
      If Not DA.GetData(0, pt) Then Return
      If Not DA.GetData(1, plane) Then Return
      If Not pt.IsValid Then Return
      If Not plane.IsValid Then Return

      Dim vec As Vector3d = pt - plane.Origin
      Dim radius As Double = vec.Length
      ' A point at the origin has no direction, so all three outputs are zero instead of an angle
      ' being computed from a zero vector.
      If radius < 1.0E-32 Then
        DA.SetData(0, 0.0)
        DA.SetData(1, 0.0)
        DA.SetData(2, 0.0)
        Return
      End If

      vec.Unitize()

      ' Projecting the point onto the plane and subtracting the origin gives the in-plane
      ' direction that the azimuth is measured along.
      Dim parallell As Vector3d = plane.ClosestPoint(pt) - plane.Origin
      ' A point on the normal line through the origin has no in-plane direction, so its azimuth is
      ' reported as 0.
      If parallell.IsTiny(1.0E-32) Then
        DA.SetData(0, 0.0)
      Else
        ' The overload that takes a plane returns a full-turn angle rather than the unsigned 0..π
        ' angle between the two vectors.
        DA.SetData(0, Vector3d.VectorAngle(plane.XAxis, parallell, plane))
      End If
      ' For example, a point straight up the Z axis has a Z-angle of 0, which gives π/2 in pole-up
      ' mode and 0 in pole-down mode. A point lying in the plane gives 0 and π/2 respectively.
      If m_planeUp Then
        DA.SetData(1, Math.PI / 2.0 - Vector3d.VectorAngle(plane.ZAxis, vec))
      Else
        DA.SetData(1, Vector3d.VectorAngle(plane.ZAxis, vec))
      End If
      DA.SetData(2, radius)
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As Windows.Forms.ToolStripDropDown)
      ' The item is shown checked when pole-down mode is active.
      Menu_AppendItem(menu, "极向下角度(&P)", AddressOf Menu_PoleDownClicked, True, Not m_planeUp).ToolTipText = "勾选后,Φ角度是测量自坐标系" & Environment.NewLine & "z轴而非坐标系XY"
    End Sub

    Private Sub Menu_PoleDownClicked(sender As Object, e As EventArgs)
      If m_planeUp Then
        ' The undo event is recorded before the flag changes so that undo restores the previous
        ' mode. ExpireSolution then recomputes the outputs in the new mode.
        RecordUndoEvent("极向下")
        m_planeUp = False
      Else
        RecordUndoEvent("极向上")
        m_planeUp = True
      End If
      UpdateMessage()
      ExpireSolution(True)
    End Sub

    Private Sub UpdateMessage()
      If m_planeUp Then
        Message = "极向上"
      Else
        Message = "极向下"
      End If
    End Sub

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      ' The key is written only for the non-default pole-down mode, so its absence means pole up.
      If Not m_planeUp Then writer.SetBoolean("AnglePoleDown", True)
      Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' The flag is reset first so that files without the key load as pole up, and UpdateMessage
      ' keeps the label in sync with the loaded mode.
      m_planeUp = True
      If reader.ItemExists("AnglePoleDown") Then m_planeUp = Not reader.GetBoolean("AnglePoleDown")
      UpdateMessage()
      Return MyBase.Read(reader)
    End Function

  End Class

End Namespace
