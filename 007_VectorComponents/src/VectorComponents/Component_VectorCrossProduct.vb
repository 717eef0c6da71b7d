' Computes the cross product of two vectors, with optional unitizing, and reports the result's
' length. The result is perpendicular to both inputs, and the order of A and B sets which way it
' points.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorCrossProduct
    Inherits GH_Component

    Public Sub New()
      MyBase.New("叉积", "XProd", "计算向量的叉积(向量积)。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量A", "A", "第一个向量", GH_ParamAccess.item)
      pManager.AddVectorParameter("向量B", "B", "第二个向量", GH_ParamAccess.item)
      pManager.AddBooleanParameter("单元化", "U", "单元化输出", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "叉积向量", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim vecA As Vector3d = Vector3d.Unset
      Dim vecB As Vector3d = Vector3d.Unset
      Dim bUnitize As Boolean
      ' All three reads must succeed. The unit toggle defaults to False, so it normally reads
      ' without extra wiring.
      If DA.GetData(0, vecA) AndAlso
         DA.GetData(1, vecB) AndAlso
         DA.GetData(2, bUnitize) Then
        If vecA.IsValid AndAlso
           vecB.IsValid Then
          ' For example, (1,0,0)×(0,1,0)=(0,0,1), while swapping A and B gives (0,0,-1). Parallel
          ' inputs give the zero vector and a length of 0.
          Dim vecO As Vector3d = Vector3d.CrossProduct(vecA, vecB)
          If bUnitize Then vecO.Unitize()
          DA.SetData(0, vecO)
          ' The length is taken after any unitizing. Without it, the length equals the area of the
          ' parallelogram spanned by A and B.
          DA.SetData(1, vecO.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorCrossProduct_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{2A5CFB31-028A-4b34-B4E1-9B20AE15312E}")
      End Get
    End Property

  End Class
End Namespace
