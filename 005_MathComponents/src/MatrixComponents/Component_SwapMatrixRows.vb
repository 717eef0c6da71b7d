' Grasshopper component that takes a matrix and two row indices and outputs the matrix with those
' two rows exchanged. SolveInstance reads the three inputs and rejects negative or out-of-range
' indices with an error message. When both indices are equal it passes the input straight through;
' otherwise it swaps the rows on a cloned matrix.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace MatrixComponents

Public Class Component_SwapMatrixRows
    Inherits GH_Component

    Public Sub New()
        MyBase.New("交换行", "SwapR", "交换矩阵中的两行", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.MatrixSwapRows_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{8600A3FC-30F0-4df6-B126-AAA79ECE5BFE}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "用于行交换的矩阵", GH_ParamAccess.item)
        pManager.AddIntegerParameter("行A", "A", "第一行索引", GH_ParamAccess.item)
        pManager.AddIntegerParameter("行B", "B", "第二行索引", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "已交换行的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim matrix As Matrix = Nothing
        If Not DA.GetData(0, matrix) Then Return
        Dim firstRow As Integer = -1
        Dim secndRow As Integer = -1
        ' OrElse stops at the first missing index, so nothing is output unless both indices
        ' arrive.
        If Not DA.GetData(1, firstRow) OrElse Not DA.GetData(2, secndRow) Then Return
        If firstRow < 0 OrElse secndRow < 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "行索引必须大于等于零")
            Return
        End If
        ' Valid indices run from 0 to RowCount - 1, so for a 4-row matrix an index of 4 is
        ' rejected here.
        If firstRow >= matrix.RowCount OrElse secndRow >= matrix.RowCount Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "行索引必须小于矩阵行数")
            Return
        End If
        ' Swapping a row with itself changes nothing, so the input matrix is returned without
        ' making a copy.
        If firstRow = secndRow Then
            DA.SetData(0, matrix)
            Return
        End If
        ' SwapRows changes the matrix in place, so it acts on a clone rather than on the instance
        ' read from input 0.
        matrix = Grasshopper.Kernel.Types.GH_Matrix.CloneMatrix(matrix)
        matrix.SwapRows(firstRow, secndRow)
        DA.SetData(0, matrix)
    End Sub

End Class

End Namespace
