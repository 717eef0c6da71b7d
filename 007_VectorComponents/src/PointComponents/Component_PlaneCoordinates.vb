' Expresses a point in a plane's own coordinate system. X and Y are the point's projected
' coordinates along the plane's axes. Z is its signed distance along the plane normal.
Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_PlaneCoordinates
      Inherits GH_Component

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PlaneCoordinates_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{5F127FA4-CA61-418E-BB2D-E3739D900F1F}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("平面坐标", "PlCoord", "获取点在平面轴系里的坐标", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "连入点", GH_ParamAccess.item)
      ' The plane input defaults to WorldXY, so an unconnected plane returns the point's world
      ' coordinates.
      pManager.AddPlaneParameter("系统", "S", "本地坐标系", GH_ParamAccess.item, Plane.WorldXY)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("X坐标", "X", "点{x}坐标", GH_ParamAccess.item)
      pManager.AddNumberParameter("Y坐标", "Y", "点{y}坐标", GH_ParamAccess.item)
      pManager.AddNumberParameter("Z坐标", "Z", "点{z}坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)

      Dim pt As Point3d = Point3d.Unset
      Dim plane As Plane = Plane.WorldXY
      If Not DA.GetData(0, pt) Then Return
      If Not DA.GetData(1, plane) Then Return
      ' An invalid point or plane produces no output for this iteration.
      If Not pt.IsValid Then Return
      If Not plane.IsValid Then Return

      ' Easy part
      Dim x As Double, y As Double
      Dim z As Double
      ' ClosestParameter measures X and Y from the plane origin along its axes, and DistanceTo
      ' measures Z along the normal. For example, a plane at (0,0,2) oriented like WorldXY and the
      ' point (1,2,5) give 1, 2 and 3. A point below the plane gets a negative Z.
      plane.ClosestParameter(pt, x, y)
      z = plane.DistanceTo(pt)

      DA.SetData(0, x)
      DA.SetData(1, y)
      DA.SetData(2, z)
    End Sub

  End Class

End Namespace
