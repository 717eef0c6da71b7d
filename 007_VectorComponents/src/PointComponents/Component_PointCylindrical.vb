' Creates a point from cylindrical coordinates relative to a plane: an angle about the plane
' normal measured from its X axis, a radius, and an elevation along the normal.
' BeforeSolveInstance caches whether the angle input is set to degrees, and SolveInstance converts
' to radians when it is. Write stores a marker key on save. Read turns degrees off for files that
' lack the marker, so those files keep reading the angle as radians.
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
  Public Class Component_PointCylindrical
      Inherits GH_Component

    ''' <summary>
    ''' Refreshed from the angle input before every solution and only read in SolveInstance.
    ''' </summary>
    Private UseDegrees As Boolean = False

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.CylindricalPoint_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{23603075-BE64-4d86-9294-C3C125A12104}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("点圆柱", "Pt", "从圆柱坐标{角度,半径,高度}创建点", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPlaneParameter("基准平面", "P", "定义圆柱坐标空间的平面", GH_ParamAccess.item, Plane.WorldXY)
      pManager.AddAngleParameter("角度", "A", "P(x,y)旋转的角度(弧度)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("半径", "R", "圆柱半径", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("高度", "E", "点的高度", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "Pt", "圆柱点坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub BeforeSolveInstance()
      ' The angle input's degree setting is read once per solution instead of once per iteration.
      UseDegrees = CType(Me.Params.Input(1), Param_Number).UseDegrees
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)

      Dim frame As Plane = Plane.Unset
      Dim x As Double = Double.NaN
      Dim y As Double = Double.NaN
      Dim z As Double = Double.NaN

      If Not DA.GetData(0, frame) Then Return
      If Not DA.GetData(1, x) Then Return
      If Not DA.GetData(2, y) Then Return
      If Not DA.GetData(3, z) Then Return

      If Not frame.IsValid Then Return
      ' NaN, infinite or otherwise invalid numbers produce no point.
      If Not RhinoMath.IsValidDouble(x) Then Return
      If Not RhinoMath.IsValidDouble(y) Then Return
      If Not RhinoMath.IsValidDouble(z) Then Return

      ' The angle input can be switched to degrees, but the trigonometry below needs radians.
      If UseDegrees Then
        x = RhinoMath.ToRadians(x)
      End If

      ' These are the in-plane coordinates of the point. For example, angle π/2 with radius 2
      ' gives u≈0 and v=2. A negative radius mirrors the point through the axis.
      Dim u As Double = y * Math.Cos(x)
      Dim v As Double = y * Math.Sin(x)

      ' PointAt places the point at the plane origin plus u along X, v along Y and z along the
      ' normal.
      DA.SetData(0, frame.PointAt(u, v, z))
    End Sub

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      ' The marker is written on every save so that Read can tell these files apart from ones
      ' saved without it.
      writer.SetBoolean("RH-43143", True)
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim rc = MyBase.Read(reader)
      ' MyBase.Read runs first so that this override of the restored degree setting is not
      ' overwritten afterwards.
      If Not reader.ItemExists("RH-43143") Then
        CType(Me.Params.Input(1), Param_Number).UseDegrees = False
      End If
      Return rc
    End Function

  End Class

End Namespace
