' Reports the length of each input vector. Nothing is written when the vector is missing or
' invalid.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorLength
    Inherits GH_Component

    Public Sub New()
      MyBase.New("向量长度", "VLen", "计算向量的长度 (振幅)。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "要测量的向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Unset fails IsValid, so no length is produced from a failed read.
      Dim vecV As Vector3d = Vector3d.Unset
      If DA.GetData(0, vecV) AndAlso vecV.IsValid Then
        ' Length is the Euclidean norm. For example, (2,3,6) gives the square root of 4+9+36,
        ' which is 7.
        DA.SetData(0, vecV.Length)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' The tertiary flag puts the component in the third group of its toolbar panel.
        Return GH_Exposure.tertiary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorLength_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{675E31BF-1775-48d7-BB8D-76B77786DD53}")
      End Get
    End Property

  End Class

End Namespace
