Imports System
Imports System.Collections.Generic
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace DivisionComponents
''' <summary>
''' Grasshopper component that splits a curve into pieces of a set length and outputs, for each
''' division parameter, the point on the curve, the tangent there and the parameter itself.
''' SolveInstance reads the curve and length, and ends with an error message when the length is too
''' short for the curve. It then asks RhinoCommon for division parameters and fills three parallel
''' lists from them. SetInitCode lets text typed when the component is placed fill the length input.
''' </summary>
Public Class Component_DivideCurveLength
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
        MyBase.New("分隔长度", "DivLength", "将曲线分隔成具有预设长度的分段", "曲线", "分隔")
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        ' Index 1 is the length input L, so init code sets the segment length, not the curve.
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
        pManager.AddNumberParameter("长度", "L", "分段长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.list)
        pManager.AddVectorParameter("切向", "T", "分隔点处的切向量", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim curve As Curve = Nothing
        Dim length As Double = Double.NaN
        ' NaN is the starting value, so a missing or invalid length ends the solve silently.
        If DA.GetData(0, curve) = False OrElse
           DA.GetData(1, length) = False OrElse
           RhinoMath.IsValidDouble(length) = False Then
            Return
        End If

        Dim crvLength As Double = curve.GetLength()
        ' The guard is relative to the curve length, not the document tolerance. For example, a
        ' 1000-unit curve rejects any L below 0.00001.
        Dim docTol As Double = 0.00000001
        If length < (docTol * crvLength) Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "分隔长度太短,已终止操作")
            Return
        End If
        Dim curveDomain As Interval = curve.Domain
        ' When DivideByLength returns Nothing, only the start of the domain is output.
        Dim ts() As Double = curve.DivideByLength(length, True)
        If ts Is Nothing Then
            ' After this fallback, each output holds exactly one item.
            ts = New Double() {curveDomain.T0}
        End If
        Dim pts As New List(Of GH_Point)()
        Dim vecs As New List(Of GH_Vector)()
        Dim lens As New List(Of GH_Number)()
        ' The third output list holds curve parameters.
        For i As Integer = 0 To ts.Length - 1
            pts.Add(New GH_Point(curve.PointAt(ts(i))))
            vecs.Add(New GH_Vector(curve.TangentAt(ts(i))))
            lens.Add(New GH_Number(ts(i)))
        Next
        DA.SetDataList(0, pts)
        DA.SetDataList(1, vecs)
        DA.SetDataList(2, lens)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.DivideCurveLength_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' Grasshopper uses this GUID to find the component in saved definitions, so changing
            ' it stops existing files from loading this component.
            Return New Guid("{FDC466A9-D3B8-4056-852A-09DBA0F74ACA}")
        End Get
    End Property

End Class
End Namespace
