' Makes the vector that runs from point A to point B, with optional unitizing, and reports its
' length. Both points must be read and valid before anything is written. Because the unit toggle
' defaults to False, the raw difference is the usual result.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_Vector2Pt
    Inherits GH_Component

    Public Sub New()
      MyBase.New("向量2点", "Vec2Pt", "于两点间创建向量。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点A", "A", "基准点", GH_ParamAccess.item)
      pManager.AddPointParameter("点B", "B", "末端点", GH_ParamAccess.item)
      pManager.AddBooleanParameter("单元化", "U", "单元化输出", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "向量", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Unset points fail IsValid, so a failed or partial read never produces a vector.
      Dim ptA As Point3d = Point3d.Unset
      Dim ptB As Point3d = Point3d.Unset
      Dim bUnitize As Boolean
      If DA.GetData(0, ptA) AndAlso
         DA.GetData(1, ptB) AndAlso
         DA.GetData(2, bUnitize) Then
        If ptA.IsValid AndAlso ptB.IsValid Then
          ' Subtracting A from B makes the vector point from A toward B. For example, A(1,1,0) and
          ' B(4,5,0) give (3,4,0).
          Dim vecOut As Vector3d = ptB - ptA
          If bUnitize Then
            ' After unitizing, (3,4,0) becomes (0.6,0.8,0), so the length output reads 1 instead
            ' of 5.
            vecOut.Unitize()
          End If
          DA.SetData(0, vecOut)
          DA.SetData(1, vecOut.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.Vector2Pt_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{934EDE4A-924A-4973-BB05-0DC4B36FAE75}")
      End Get
    End Property

  End Class
End Namespace
