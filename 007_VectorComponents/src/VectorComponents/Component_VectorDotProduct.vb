Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace VectorComponents
''' <summary>
''' Computes the dot product of A and B. When U is true both vectors are unitized first, so the
''' result is the cosine of the angle between them.
''' </summary>
Public Class Component_VectorDotProduct
  Inherits GH_Component

  Public Sub New()
    MyBase.New("点积", "DProd", "计算向量的点积(数量积)。", "向量", "向量")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddVectorParameter("向量A", "A", "第一个向量", GH_ParamAccess.item)
    pManager.AddVectorParameter("向量B", "B", "第二个向量", GH_ParamAccess.item)
    pManager.AddBooleanParameter("单元化", "U", "单元化输入", GH_ParamAccess.item, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddNumberParameter("点积", "D", "向量点积", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim x, y As Vector3d
    Dim unit As Boolean
    x = Vector3d.Unset
    y = Vector3d.Unset

    ' U defaults to False, so its GetData succeeds when it is unconnected. Any missing or invalid
    ' vector leaves the output empty.
    If Not DA.GetData(0, x) OrElse Not DA.GetData(1, y) OrElse Not DA.GetData(2, unit) OrElse Not x.IsValid OrElse Not y.IsValid Then Return
    If unit Then
      ' The Unitize results are ignored, so a zero-length vector stays zero and the product is 0
      ' rather than an error. For example, A (3,4,0) and B (1,0,0) give 3 raw or 0.6 unitized.
      x.Unitize()
      y.Unitize()
    End If

    DA.SetData(0, x * y)
  End Sub

#Region "Icon & Guid"
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  ' <summary>
  ' Provides an Icon for every component that will be visible in the User Interface.
  ' Icons need to be 24x24 pixels.
  ' </summary>
  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.VectorDotProduct_24x24
    End Get
  End Property

  ' <summary>
  ' Each component must have a unique Guid to identify it. 
  ' It is vital this Guid doesn't change otherwise old ghx files 
  ' that use the old ID will partially fail during loading.
  ' </summary>
  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{43B9EA8F-F772-40f2-9880-011A9C3CBBB0}")
    End Get
  End Property
#End Region
End Class
End Namespace
