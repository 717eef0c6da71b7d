' Flattens a Rhino matrix into its row count, its column count and a list of its cell values.
' SolveInstance loops over rows outside and columns inside, so the list is row-major, the same
' layout the construct-matrix component reads. Feeding R, C and V straight back into that
' component rebuilds the same matrix.
Imports Grasshopper.Kernel
Imports System.Drawing
Imports Rhino.Geometry

Namespace MatrixComponents
Public Class Component_DeconstructMatrix
    Inherits GH_Component

    Public Sub New()
        MyBase.New("解构矩阵", "DeMatrix", "将矩阵解构成其组成部分", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.DecomposeMatrix_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.primary + GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{3AA2A080-E322-4be3-8C6E-BAF6C8000CF1}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "要解构的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("行", "R", "此矩阵中的行数", GH_ParamAccess.item)
        pManager.AddIntegerParameter("列", "C", "此矩阵中的列数", GH_ParamAccess.item)
        pManager.AddNumberParameter("值", "V", "矩阵值", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim M As Matrix = Nothing

        If Not DA.GetData(0, M) Then Return

        Dim R As Integer = M.RowCount
        Dim C As Integer = M.ColumnCount
        Dim V As New List(Of Double)

        For i As Integer = 0 To R - 1
            For j As Integer = 0 To C - 1
                ' A 2 by 3 matrix gives six values, with cell (i, j) at list position i * 3 + j.
                V.Add(M(i, j))
            Next
        Next

        DA.SetData(0, R)
        DA.SetData(1, C)
        DA.SetDataList(2, V)
    End Sub
End Class
End Namespace
