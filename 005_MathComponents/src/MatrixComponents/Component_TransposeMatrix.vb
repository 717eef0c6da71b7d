' Grasshopper component that outputs the transpose of its single input matrix, so an m-by-n matrix
' comes out n-by-m.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace MatrixComponents

Public Class Component_TransposeMatrix
    Inherits GH_Component

    Public Sub New()
        MyBase.New("转置矩阵", "Transpose", "转置一个矩阵(交换行和列)", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.TransposeMatrix_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{0E90B1F3-B870-4e09-8711-4BF819675D90}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "一个新创建的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "已转置的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim matrix As Matrix = Nothing
        ' With no matrix on the input the solve ends here and the output stays empty.
        If Not DA.GetData(0, matrix) Then Return
        ' Transpose works in place, so a clone is transposed and the input instance is left
        ' unchanged. For example, a 2x3 input gives a 3x2 output whose entry (j, i) is the input's
        ' entry (i, j).
        matrix = Grasshopper.Kernel.Types.GH_Matrix.CloneMatrix(matrix)
        matrix.Transpose()
        DA.SetData(0, matrix)
    End Sub

End Class

End Namespace
