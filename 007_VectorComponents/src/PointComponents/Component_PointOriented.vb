Imports Grasshopper
Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_PointOriented
      Inherits GH_Component

#Region " Properties "

      ''' <summary>
      ''' Secondary exposure places the component in the second group of its panel.
      ''' </summary>
      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PlanePoint_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          ' Saved definitions locate this component by this identifier, so altering it orphans
          ' existing files.
          Return New Guid("{AA333235-5922-424c-9002-1E0B866A854B}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("点定向", "Pt", "从平面坐标{u,v,w}创建点。", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      ' With the WorldXY default, U, V and W become plain world X, Y and Z coordinates when no
      ' plane is connected.
      pManager.AddPlaneParameter("基准平面", "P", "定义坐标空间的平面", GH_ParamAccess.item, Plane.WorldXY)
      ' Zero defaults mean an unconnected coordinate adds nothing, so with all three left empty
      ' the output is the plane origin.
      pManager.AddNumberParameter("U部分", "U", "平面上的U参数", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("V部分", "V", "平面上的V参数", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("W部分", "W", "平面上的W参数(高度)", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "Pt", "已定向点的坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      ' NaN and Unset start values are only placeholders, and each is overwritten by a successful
      ' GetData before use.
      Dim frame As Plane = Plane.Unset
      Dim x As Double = Double.NaN
      Dim y As Double = Double.NaN
      Dim z As Double = Double.NaN

      ' A missing input ends this iteration with no output and no message. The same holds for the
      ' invalid plane or invalid numbers checked below.
      If Not DA.GetData(0, frame) Then Return
      If Not DA.GetData(1, x) Then Return
      If Not DA.GetData(2, y) Then Return
      If Not DA.GetData(3, z) Then Return

      ' A degenerate plane, such as one with zero-length axes, fails IsValid and yields no point.
      If Not frame.IsValid Then Return
      ' RhinoMath.IsValidDouble rejects NaN, infinities and RhinoMath.UnsetValue, so non-finite
      ' coordinates never reach PointAt.
      If Not RhinoMath.IsValidDouble(x) Then Return
      If Not RhinoMath.IsValidDouble(y) Then Return
      If Not RhinoMath.IsValidDouble(z) Then Return

      ' Origin + x·XAxis + y·YAxis + z·ZAxis. For WorldXY moved to (0,0,10), U=1, V=2, W=3 gives
      ' (1,2,13).
      DA.SetData(0, frame.PointAt(x, y, z))
    End Sub

  End Class

End Namespace
