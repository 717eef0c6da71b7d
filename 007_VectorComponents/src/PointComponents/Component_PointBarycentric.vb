' Builds a point from three anchor points and three barycentric weights. SolveInstance rescales
' the weights so they sum to one, then returns the weighted sum of the anchors. A zero weight sum
' is reported as an error and produces no point.
Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_PointBarycentric
      Inherits GH_Component

#Region " Properties "

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.BarycentricPoint_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{9ADFFD61-F5D1-4e9e-9572-E8D9145730DC}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("重心", "BCentric", "从重心坐标{u,v,w}创建点", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点A", "A", "第一个锚点", GH_ParamAccess.item)
      pManager.AddPointParameter("点B", "B", "第二个锚点", GH_ParamAccess.item)
      pManager.AddPointParameter("点C", "C", "第三个锚点", GH_ParamAccess.item)
      ' All three weights default to 1.0. After normalisation they become 1/3 each, so an unwired
      ' component returns the triangle's centroid.
      pManager.AddNumberParameter("坐标U", "U", "第一个重心坐标", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("坐标V", "V", "第二个重心坐标", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("坐标W", "W", "第三个重心坐标", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "P", "重心点坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)

      Dim A As Point3d = Point3d.Origin
      Dim B As Point3d = Point3d.Origin
      Dim C As Point3d = Point3d.Origin
      Dim u As Double = 0.0
      Dim v As Double = 0.0
      Dim w As Double = 0.0

      If Not DA.GetData(0, A) Then Return
      If Not DA.GetData(1, B) Then Return
      If Not DA.GetData(2, C) Then Return
      If Not DA.GetData(3, u) Then Return
      If Not DA.GetData(4, v) Then Return
      If Not DA.GetData(5, w) Then Return

      ' The weights must be divided by their sum, so a zero sum cannot be normalised. For example,
      ' u=1, v=-1, w=0 triggers the error and no output is set.
      Dim s As Double = u + v + w
      If s = 0.0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "重心坐标的和不能为零。")
        Return
      End If

      ' Normalising is skipped when the sum is already exactly one. For example, u=2, v=1, w=1
      ' gives s=4 and weights 0.5, 0.25 and 0.25.
      If s <> 1.0 Then
        u /= s
        v /= s
        w /= s
      End If

      ' Because the weights sum to one, this is an affine combination, so the result does not
      ' depend on where the world origin lies. Negative weights place the point outside the
      ' triangle.
      Dim pt As Point3d = u * A + v * B + w * C
      DA.SetData(0, pt)
    End Sub

  End Class

End Namespace
