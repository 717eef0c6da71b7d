' Reverses a vector's direction by negating each component, once per input vector. Missing or
' invalid vectors produce no output.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorReverse
    Inherits GH_Component

    Public Sub New()
      MyBase.New("反转", "Rev", "反转向量(乘以-1)。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "基准向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "已反转的向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Unset fails IsValid, which stops a failed read from being reversed.
      Dim vecV As Vector3d = Vector3d.Unset
      If DA.GetData(0, vecV) AndAlso vecV.IsValid Then
        ' Reverse works in place on the local copy. For example, (1,-2,3) becomes (-1,2,-3) with
        ' the same length.
        vecV.Reverse()
        DA.SetData(0, vecV)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Combined flags place the component in the tertiary group with the obscure flag.
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorReverse_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{D5788074-D75D-4021-B1A3-0BF992928584}")
      End Get
    End Property

  End Class
End Namespace
