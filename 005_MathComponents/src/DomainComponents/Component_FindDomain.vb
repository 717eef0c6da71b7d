' Searches a list of intervals for the first one that contains a number and, failing that, for the
' one nearest to it. SolveInstance scans the list once, in order. The first containing interval is
' reported on both outputs and ends the search. Otherwise the scan tracks the smallest gap to any
' interval, then reports -1 for containment and that interval's index for nearness.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports Rhino
Imports Rhino.Geometry
Imports System.Runtime.InteropServices

Namespace DomainComponents
Public Class Component_FindDomain
    Inherits GH_Component

    Public Sub New()
        MyBase.New("查找区间", "FDom", "查找包含特定值的第一个区间", "数学", "区间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.FindInterval_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary + GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{0B5C7FAD-0473-41aa-BF52-D7A861DCAA29}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddIntervalParameter("区间", "D", "要被搜索的一组区间", GH_ParamAccess.list)
        pManager.AddNumberParameter("数值", "N", "要测试的数值", GH_ParamAccess.item)
        ' When the strict flag is true, a value equal to an interval's bound does not count as
        ' inside.
        pManager.AddBooleanParameter("严格", "S", "严格比较，若true，则值必须在区间内部", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("索引", "I", "包含指定值的第一个区间的索引", GH_ParamAccess.item)
        pManager.AddIntegerParameter("邻近", "N", "与指定值最相近区间的索引", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim Domains As New List(Of Interval)
        Dim Value As Double = Double.NaN
        Dim IsStrict As Boolean = False

        If Not DA.GetDataList(0, Domains) Then Return
        If Not DA.GetData(1, Value) Then Return
        If Not DA.GetData(2, IsStrict) Then Return

        ' An empty list leaves both outputs unset, while an invalid number below sets both to -1.
        If Domains.Count = 0 Then Return
        If Not RhinoMath.IsValidDouble(Value) Then
            DA.SetData(0, -1)
            DA.SetData(1, -1)
            Return
        End If

        Dim L As Integer = -1
        Dim D As Double = Double.MaxValue

        For i As Integer = 0 To Domains.Count - 1
            ' Stopping at the first match means overlapping intervals resolve to the lowest index.
            If Domains(i).IncludesParameter(Value, IsStrict) Then
                DA.SetData(0, i)
                DA.SetData(1, i)
                Return
            End If

            Dim d0 As Double = 0.0
            ' The gap is measured from whichever side the value lies on. With intervals 0 to 1 and
            ' 3 to 4 and value 2.5, the gaps are 1.5 and 0.5, so the nearest index is 1. A bound
            ' value rejected under strict comparison gets a gap of 0.
            If Value <= Domains(i).Min Then
                d0 = Domains(i).Min - Value
            Else
                d0 = Value - Domains(i).Max
            End If

            ' Strict less-than keeps the earlier index when two gaps are equal.
            If d0 < D Then
                D = d0
                L = i
            End If
        Next

        DA.SetData(0, -1)
        DA.SetData(1, L)
    End Sub
End Class
End Namespace
