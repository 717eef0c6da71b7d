' Builds a Rhino matrix of a given size from an optional flat list of numbers. SolveInstance
' checks the row and column counts, then chooses one of three fill modes by how many values
' arrived. No values gives ones on the diagonal, one value fills every cell, and exactly rows
' times columns values fill the cells row by row.
Imports Grasshopper.Kernel
Imports System.Drawing
Imports Rhino.Geometry

Namespace MatrixComponents
Public Class Component_ConstructMatrix
    Inherits GH_Component

    Public Sub New()
        MyBase.New("构造矩阵", "矩阵", "从初始值构造一个矩阵", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.CreateMatrix_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{54AC80CF-74F3-43f7-834C-0E3FE94632C6}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddIntegerParameter("行", "R", "此矩阵中的行数", GH_ParamAccess.item, 3)
        pManager.AddIntegerParameter("列", "C", "此矩阵中的列数", GH_ParamAccess.item, 3)
        pManager.AddNumberParameter("值", "V", "(可选)矩阵值，若省略，将创建一个单位矩阵", GH_ParamAccess.list)

        ' Making the values optional lets the component solve with only the sizes connected, which
        ' leads to the diagonal case.
        pManager.Param(2).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "一个新创建的矩阵", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim R As Integer = 0
        Dim C As Integer = 0

        'Get data.
        If Not DA.GetData(0, R) Then Return
        If Not DA.GetData(1, C) Then Return

        'Validate data.
        If R <= 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩阵必须至少有一行")
            Return
        End If
        If C <= 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩阵必须至少有一列")
            Return
        End If

        Dim V As New List(Of Double)
        ' The return value is ignored because the input is optional; V just stays empty when
        ' nothing is connected.
        DA.GetDataList(2, V)

        ' A single value is allowed besides the exact count; with 3 rows and 3 columns, any count
        ' other than 0, 1 or 9 is rejected.
        If V.Count > 1 AndAlso V.Count <> R * C Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩阵值的数量必须等于行*列")
            Return
        End If

        'Create output matrix.
        Dim M As New Matrix(R, C)

        If V.Count = 0 Then
            'No values specified, set the matrix to Identity.
            M.SetDiagonal(1.0)
        ElseIf V.Count = 1 Then
            'Single value specified, use that as the default state for the matrix.
            For i As Integer = 0 To R - 1
                For j As Integer = 0 To C - 1
                    M(i, j) = V(0)
                Next
            Next
        Else
            'Assign values to matrix.
            Dim index As Integer = -1
            ' Values are read row by row: for 2 rows, 3 columns and values 1 to 6, index runs 0 to
            ' 5 and cell (1, 0) gets the fourth value, 4.
            For i As Integer = 0 To R - 1
                For j As Integer = 0 To C - 1
                    index += 1
                    M(i, j) = V(index)
                Next
            Next
        End If

        'Assign output.
        DA.SetData(0, M)
    End Sub
End Class
End Namespace
