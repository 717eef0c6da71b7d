' Scales a vector to unit length while keeping its direction. It runs once per input vector and
' writes nothing for a missing or invalid one.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_UnitVector
    Inherits GH_Component

    Public Sub New()
      MyBase.New("单元向量", "Unit", "单元化向量。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "基准向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "单元向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Unset fails IsValid, so the output stays empty unless GetData supplies a real vector.
      Dim vecV As Vector3d = Vector3d.Unset
      If DA.GetData(0, vecV) AndAlso vecV.IsValid Then
        ' Unitize changes vecV in place. For example, (0,3,4) becomes (0,0.6,0.8).
        vecV.Unitize()
        DA.SetData(0, vecV)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Combined flags place the component in the secondary group with the obscure flag.
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorUnitize_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{D2DA1306-259A-4994-85A4-672D8A4C7805}")
      End Get
    End Property

  End Class
End Namespace
