' Adds two vectors, with optional unitizing, and reports the length of the result. Both vectors
' must be read and valid. The unit toggle defaults to False, so the plain sum is the usual result.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents

  Public Class Component_VectorSum
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Addition", "VAdd", "Perform vector-vector addition.", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量A", "A", "第一个向量", GH_ParamAccess.item)
      pManager.AddVectorParameter("向量B", "B", "第二个向量", GH_ParamAccess.item)
      pManager.AddBooleanParameter("单元化", "U", "单元化输出", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "Sum vector", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "Sum vector length", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Unset fails IsValid, which keeps the outputs empty unless both vectors are really
      ' supplied.
      Dim vecA As Vector3d = Vector3d.Unset
      Dim vecB As Vector3d = Vector3d.Unset
      Dim bUnitize As Boolean
      If DA.GetData(0, vecA) AndAlso
         DA.GetData(1, vecB) AndAlso
         DA.GetData(2, bUnitize) Then
        If vecA.IsValid AndAlso
           vecB.IsValid Then
          ' Addition is per component. For example, (1,0,0)+(0,1,0) gives (1,1,0) with a length of
          ' about 1.414.
          Dim vecO As Vector3d = vecA + vecB
          ' Unitizing (1,1,0) gives about (0.707,0.707,0), so the length output then reads 1.
          If bUnitize Then vecO.Unitize()
          DA.SetData(0, vecO)
          DA.SetData(1, vecO.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Flagged hidden, so the component does not show on the toolbar.
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorAddition_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{FB012EF9-4734-4049-84A0-B92B85BB09DA}")
      End Get
    End Property

  End Class
End Namespace
