' Creates a point from spherical coordinates relative to a plane: an azimuth in the plane, an
' elevation angle above it, and a distance from the origin. BeforeSolveInstance caches the degree
' setting of each angle input, and SolveInstance converts flagged angles to radians. The point is
' first computed in world axes and then transformed into the plane. Write and Read use the same
' marker key to switch degrees off on both angle inputs when loading files that lack it.
Imports Grasshopper
Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_PointPolar
      Inherits GH_Component

    ''' <summary>
    ''' One flag per angle input. Each is refreshed before every solution, so the inputs can be
    ''' toggled independently.
    ''' </summary>
    Private UseXyDegrees As Boolean = False
    Private UseZzDegrees As Boolean = False

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PolarPoint_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{A435F5C8-28A2-43e8-A52A-0B6E73C2E300}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("点极坐标", "Pt", "从极坐标{Φ,Θ,偏移}创建点。", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPlaneParameter("基准平面", "P", "定义极坐标空间的平面", GH_ParamAccess.item, Plane.WorldXY)
      pManager.AddAngleParameter("XY角度", "xy", "P(x,y)旋转的角度(弧度)", GH_ParamAccess.item, 0.0)
      pManager.AddAngleParameter("Z角度", "z", "P(z)旋转的角度(弧度)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("偏移", "d", "点的偏移距离", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "Pt", "极性点的坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub BeforeSolveInstance()
      UseXyDegrees = CType(Me.Params.Input(1), Param_Number).UseDegrees
      UseZzDegrees = CType(Me.Params.Input(2), Param_Number).UseDegrees
    End Sub

    Protected Overrides Sub SolveInstance(ByVal access As Kernel.IGH_DataAccess)

      Dim plane As Plane = Plane.Unset
      Dim xy As Double = Double.NaN
      Dim z As Double = Double.NaN
      Dim d As Double = Double.NaN

      If Not access.GetData(0, plane) Then Return
      If Not access.GetData(1, xy) Then Return
      If Not access.GetData(2, z) Then Return
      If Not access.GetData(3, d) Then Return

      ' An invalid plane or number produces no point for this iteration.
      If Not plane.IsValid Then Return
      If Not RhinoMath.IsValidDouble(z) Then Return
      If Not RhinoMath.IsValidDouble(xy) Then Return
      If Not RhinoMath.IsValidDouble(d) Then Return

      ' Each angle input can be switched to degrees independently, but the trigonometry needs
      ' radians.
      If UseXyDegrees Then
        xy = RhinoMath.ToRadians(xy)
      End If

      If UseZzDegrees Then
        z = RhinoMath.ToRadians(z)
      End If

      ' The z angle is an elevation measured from the XY plane toward the normal, so z=0 keeps the
      ' point in the plane. For example, xy=π/2, z=0, d=2 gives (0,2,0), and any xy with z=π/2,
      ' d=1 gives (0,0,1).
      Dim pt As New Point3d(d * Math.Cos(xy) * Math.Cos(z), d * Math.Sin(xy) * Math.Cos(z), d * Math.Sin(z))
      ' This basis change carries the coordinates computed against WorldXY into the plane's frame.
      ' With the default WorldXY plane it is the identity.
      Dim xf As Transform = Transform.ChangeBasis(plane, Plane.WorldXY)

      pt.Transform(xf)

      access.SetData(0, pt)

    End Sub

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetBoolean("RH-43143", True)
      Return MyBase.Write(writer)
    End Function
    ''' <summary>
    ''' Both angle inputs fall back to radians for files saved without the marker. This happens
    ''' after MyBase.Read so the restored setting does not win.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim rc = MyBase.Read(reader)
      If Not reader.ItemExists("RH-43143") Then
        CType(Me.Params.Input(1), Param_Number).UseDegrees = False
        CType(Me.Params.Input(2), Param_Number).UseDegrees = False
      End If
      Return rc
    End Function

  End Class

End Namespace
