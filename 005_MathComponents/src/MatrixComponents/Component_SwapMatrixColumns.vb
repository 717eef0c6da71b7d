' Grasshopper component that takes a matrix and two column indices and outputs the matrix with
' those two columns exchanged. SolveInstance reads the three inputs and rejects negative or
' out-of-range indices with an error message. When both indices are equal it passes the input
' straight through; otherwise it swaps the columns on a cloned matrix.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace MatrixComponents

Public Class Component_SwapMatrixColumns
    Inherits GH_Component

    Public Sub New()
        MyBase.New("交换列", "SwapC", "交换矩阵中的两列", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.MatrixSwapColumns_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{4CEBCAF7-9A6A-435b-8F8F-95A62BACB0F2}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "用于列交换的矩阵", GH_ParamAccess.item)
        pManager.AddIntegerParameter("列A", "A", "第一列索引", GH_ParamAccess.item)
        pManager.AddIntegerParameter("列B", "B", "第二列索引", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "已交换行的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim matrix As Matrix = Nothing
        If Not DA.GetData(0, matrix) Then Return
        Dim firstCol As Integer = -1
        Dim secndCol As Integer = -1
        ' OrElse stops at the first missing index, so nothing is output unless both indices
        ' arrive.
        If Not DA.GetData(1, firstCol) OrElse Not DA.GetData(2, secndCol) Then Return
        If firstCol < 0 OrElse secndCol < 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "列索引必须大于等于零")
            Return
        End If
        ' Valid indices run from 0 to ColumnCount - 1, so for a 3-column matrix an index of 3 is
        ' rejected here.
        If firstCol >= matrix.ColumnCount OrElse secndCol >= matrix.ColumnCount Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "列索引必须小于矩阵列数")
            Return
        End If
        ' Swapping a column with itself changes nothing, so the input matrix is returned without
        ' making a copy.
        If firstCol = secndCol Then
            DA.SetData(0, matrix)
            Return
        End If
        ' SwapColumns changes the matrix in place, so it acts on a clone rather than on the
        ' instance read from input 0.
        matrix = Grasshopper.Kernel.Types.GH_Matrix.CloneMatrix(matrix)
        matrix.SwapColumns(firstCol, secndCol)
        DA.SetData(0, matrix)
    End Sub

End Class

End Namespace
