' Divides a curve into N equal-length spans and gives each division point a plane whose X axis is
' the tangent flattened onto world XY. Every frame therefore has a horizontal X axis and a normal
' along world +Z. Points whose tangent is vertical get no frame, and their parameters are dropped
' as well, so the two output lists stay aligned.
Imports System
Imports System.Collections.Generic
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_CurveFramesHorizontal
    Inherits GH_Component

    Public Sub New()
        MyBase.New("水平多框架", "HFrames", "生成数个等距、水平对齐的曲线框架。", "曲线", "分隔")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
        pManager.AddIntegerParameter("总数", "N", "分段数", GH_ParamAccess.item, 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddPlaneParameter("框架", "F", "曲率框架", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim crv As Curve = Nothing
        Dim num As Integer = -1
        If DA.GetData(0, crv) AndAlso DA.GetData(1, num) AndAlso num > 0 Then
            ' Ends are included, so an open curve with N = 10 gives 11 parameters.
            Dim ts() As Double = crv.DivideByCount(num, True)
            Dim planes As New List(Of GH_Plane)()
            Dim params As New List(Of GH_Number)()
            If ts IsNot Nothing Then
                For Each t As Double In ts
                    Dim tan As Vector3d = crv.TangentAt(t)
                    ' Zeroing Z projects the tangent onto XY; a vertical tangent becomes the zero
                    ' vector, Unitize returns False and that point is skipped.
                    tan.Z = 0
                    If tan.Unitize() Then
                        ' Example: flattened tangent (1,0,0) gives Z × X = (0,1,0), so Y points to
                        ' the tangent's left in plan and the normal X × Y is +Z.
                        Dim y As Vector3d = Vector3d.CrossProduct(Vector3d.ZAxis, tan)
                        Dim plane As New Plane(crv.PointAt(t), tan, y)
                        planes.Add(New GH_Plane(plane))
                        params.Add(New GH_Number(t))
                    End If
                Next
            End If
            ' Both lists are set even when DivideByCount returned Nothing, giving empty outputs
            ' instead of unset ones.
            DA.SetDataList(0, planes)
            DA.SetDataList(1, params)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.CurveFramesHorizontal_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{8D058945-CE47-4e7c-82AF-3269295D7890}")
        End Get
    End Property

End Class
End Namespace
