' Splits one vector into its X, Y and Z numbers, one set of outputs per input vector. Nothing is
' written when the vector is missing or invalid.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents

  Public Class Component_DeconstructVector
    Inherits GH_Component

    Public Sub New()
      MyBase.New("解构向量", "DeVec", "将向量解构成其组件部分。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "输入向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("X部分", "X", "向量{x}部分", GH_ParamAccess.item)
      pManager.AddNumberParameter("Y部分", "Y", "向量{y}部分", GH_ParamAccess.item)
      pManager.AddNumberParameter("Z部分", "Z", "向量{z}部分", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Vector3d.Unset fails IsValid, so the outputs are only written once GetData has replaced it
      ' with a real vector.
      Dim vecV As Vector3d = Vector3d.Unset
      ' Both tests must pass. A failed read or an invalid vector leaves all three outputs empty.
      If DA.GetData(0, vecV) AndAlso vecV.IsValid Then
        ' For example, (1,-2,5) gives X=1, Y=-2 and Z=5. The output indices match the order in
        ' RegisterOutputParams.
        DA.SetData(0, vecV.X)
        DA.SetData(1, vecV.Y)
        DA.SetData(2, vecV.Z)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorComponents_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{A50FCD4A-CF42-4c3f-8616-022761E6CC93}")
      End Get
    End Property

    Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
      Get
        ' Extra search terms that let users find the component by typing these words.
        Return {"XYZ", "Decompose", "Components"}
      End Get
    End Property

  End Class
End Namespace
