' Builds a vector from three separate numbers and also reports its length. Grasshopper calls
' SolveInstance once per matched set of X, Y and Z values. Each input defaults to 0.0, so an
' unconnected input counts as zero instead of stopping the solve.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace VectorComponents
  Public Class Component_ConstructVector
    Inherits GH_Component

    Public Sub New()
      MyBase.New("向量XYZ", "Vec", "从{xyz}部分创建向量。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddNumberParameter("X部分", "X", "向量{x}部分", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("Y部分", "Y", "向量{y}部分", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("Z部分", "Z", "向量{z}部分", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "向量构造", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' NaN starting values fail the IsValidDouble test unless GetData overwrites them with real
      ' input.
      Dim dX As Double = Double.NaN
      Dim dY As Double = Double.NaN
      Dim dZ As Double = Double.NaN
      If DA.GetData(0, dX) AndAlso DA.GetData(1, dY) AndAlso DA.GetData(2, dZ) Then
        ' IsValidDouble rejects NaN, infinity and Rhino's unset value, so both outputs stay empty
        ' for that iteration instead of carrying a meaningless vector.
        If Rhino.RhinoMath.IsValidDouble(dX) AndAlso
           Rhino.RhinoMath.IsValidDouble(dY) AndAlso
           Rhino.RhinoMath.IsValidDouble(dZ) Then
          ' For example, X=3, Y=4, Z=0 gives the vector (3,4,0) and a length of 5.
          Dim vecV As New Vector3d(dX, dY, dZ)
          DA.SetData(0, vecV)
          DA.SetData(1, vecV.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorFromXYZ_24x24
      End Get
    End Property

    ''' <summary>
    ''' Saved definitions find this component by this Guid, so changing it stops existing files from
    ''' loading it.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{56B92EAB-D121-43f7-94D3-6CD8F0DDEAD8}")
      End Get
    End Property

    Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
      Get
        Return {"XYZ"}
      End Get
    End Property

  End Class
End Namespace
