' Inverts a Rhino matrix and reports whether the inversion succeeded. SolveInstance reads the
' matrix and a tolerance and inverts its own copy. It writes both the copy and the success flag,
' so downstream components get a matrix even when inversion fails.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace MatrixComponents
Public Class Component_InvertMatrix
    Inherits GH_Component

    Public Sub New()
        MyBase.New("求逆矩阵", "MInvert", "求逆一个矩阵", "数学", "矩阵")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.InvertMatrix_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary + GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{F986E79A-1215-4822-A1E7-3311DBDEB851}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "要求逆的矩阵", GH_ParamAccess.item)
        pManager.AddNumberParameter("公差", "t", "0公差为求逆", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddMatrixParameter("矩阵", "M", "已求逆的矩阵", GH_ParamAccess.item)
        pManager.AddBooleanParameter("成功", "S", "布尔指示求逆是否成功", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim M As Matrix = Nothing
        If Not DA.GetData(0, M) Then Return
        Dim tol As Double = 0.0
        ' If reading the tolerance fails, tol keeps its default of zero and the solve goes on.
        DA.GetData(1, tol)

        ' Invert changes the matrix it is called on, so the input is cloned first; without this,
        ' the matrix still held by the upstream parameter would be overwritten.
        M = GH_Matrix.CloneMatrix(M)
        Dim B As Boolean = M.Invert(tol)

        ' The matrix is output even when B is false, so consumers should check the success flag
        ' before using it.
        DA.SetData(0, M)
        DA.SetData(1, B)
    End Sub
End Class
End Namespace
