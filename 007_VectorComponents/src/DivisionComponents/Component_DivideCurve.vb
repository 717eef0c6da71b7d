' Divides a curve into N equal-length spans and can add the curve's C1 discontinuities as extra
' division points, outputting points, tangents and parameters. Compute does the geometry and
' returns DivisionItem records. SolveInstance runs in two phases: during pre-solve it reads inputs
' and queues Compute as a Task in TaskList. In the solve phase it takes the finished result, or
' calls Compute directly when no task result is available, and unpacks the items into three
' aligned output lists.
Imports System.Collections.Generic
Imports System.Linq
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_DivideCurve
    Inherits GH_TaskCapableComponent(Of List(Of Component_DivideCurve.DivisionItem))
    Implements IGH_InitCodeAware

    #Region "构造函数"

    Public Sub New()
        MyBase.New("分隔曲线", "Divide", "将曲线分隔成等长分段", "曲线", "分隔")
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        ' The creation-time init code is routed to input 1, the count N.
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
        pManager.AddIntegerParameter("总数", "N", "分段数", GH_ParamAccess.item, 10)
        pManager.AddBooleanParameter("节点", "K", "节点处分隔分段", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.list)
        pManager.AddVectorParameter("切向", "T", "分隔点处的切向量", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
    End Sub

    #End Region

    #Region "核心计算"

    ''' <summary>
    ''' Items come back sorted and de-duplicated by parameter only when split is set; otherwise they
    ''' keep DivideByCount order.
    ''' </summary>
    Private Function Compute(crv As Curve, count As Integer, split As Boolean) As List(Of Component_DivideCurve.DivisionItem)
        ' The capacity leaves room beyond the count for discontinuity points, and Math.Max keeps
        ' it non-negative when count is negative.
        Dim ret As New List(Of Component_DivideCurve.DivisionItem)(Math.Max(count, 0) + 10)
        If crv Is Nothing Then
            Return ret
        End If

        ' A negative count only warns and execution continues, so discontinuity points can still
        ' be produced when split is on.
        If count < 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "此分隔数必须至少为0。")
        End If

        If count > 0 Then
            Dim t() As Double
            Dim p() As Point3d = Nothing
            ' DivideByCount also fills p with the point at each returned parameter, so p(i)
            ' belongs to t(i).
            t = crv.DivideByCount(count, True, p)
            If t Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线分隔未能返回任何点。")
            Else
                For i As Integer = 0 To t.Length - 1
                    Dim item As New Component_DivideCurve.DivisionItem()
                    Dim param As Double = t(i)
                    item.Parameter = param
                    item.Point = p(i)
                    item.Tangent = crv.TangentAt(param)
                    ret.Add(item)
                Next
            End If
        End If

        If split Then
            Dim start As Double = crv.Domain(0)
            Dim [end] As Double = crv.Domain(1)
            Dim [next] As Double = start
            ' Each call searches from start to end for the next C1 break and writes it to next;
            ' setting start to next afterwards makes the following search begin past the break
            ' just found.
            Do While crv.GetNextDiscontinuity(Continuity.C1_continuous,
                                          start, [end], [next])
                ' A break reported at the domain end is the curve's end, not an interior kink, so
                ' the search stops there.
                If Math.Abs([next] - [end]) < 4.9407E-320 Then
                    Exit Do
                End If
                Dim item As New Component_DivideCurve.DivisionItem()
                item.Parameter = [next]
                item.Point = crv.PointAt([next])
                item.Tangent = crv.TangentAt([next])
                ret.Add(item)

                start = [next]
            Loop

            ' Sort uses DivisionItem.CompareTo, which merges the discontinuity items into
            ' parameter order among the division items.
            ret.Sort()
            ' Walking backward lets RemoveAt drop ret(i) without shifting entries not yet visited;
            ' for example, a division point and a kink both at t = 0.5 collapse to one item.
            For i As Integer = ret.Count - 1 To 1 Step -1
                If Math.Abs(ret(i).Parameter - ret(i - 1).Parameter) < 0.000000000001 Then
                    ret.RemoveAt(i)
                End If
            Next
        End If

        Return ret
    End Function

    #End Region

    #Region "类型定义"

    ''' <summary>
    ''' Holds one division result; instances compare by Parameter alone, so sorting a list orders
    ''' them along the curve.
    ''' </summary>
    Public Class DivisionItem
        Implements IComparable(Of Component_DivideCurve.DivisionItem)

        Public Point As Point3d
        Public Tangent As Vector3d
        Public Parameter As Double

        Public Function CompareTo(other As Component_DivideCurve.DivisionItem) As Integer Implements IComparable(Of Component_DivideCurve.DivisionItem).CompareTo
            Return Me.Parameter.CompareTo(other.Parameter)
        End Function
    End Class

    #End Region

    #Region "解算函数"

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' Pre-solve phase: collect this iteration's inputs and start Compute on a worker task that
        ' observes the component's cancel token.
        If MyBase.InPreSolve Then
            Dim t As Task(Of List(Of Component_DivideCurve.DivisionItem)) = Nothing
            Dim crv As Curve = Nothing
            Dim cnt As Integer = -1
            Dim split As Boolean = False
            If DA.GetData(0, crv) AndAlso DA.GetData(1, cnt) AndAlso DA.GetData(2, split) Then
                t = Task.Run(Function()
                                 Return Me.Compute(crv, cnt, split)
                             End Function, Me.CancelToken)
            End If

            ' The task, or Nothing when an input was missing, is appended on every iteration, so
            ' TaskList keeps one entry per iteration.
            Me.TaskList.Add(t)

            Return
        End If

        Dim items As List(Of Component_DivideCurve.DivisionItem) = Nothing
        ' When GetSolveResults yields no result, the same inputs are read again and Compute runs
        ' synchronously on this thread.
        If Not GetSolveResults(DA, items) Then
            Dim crv As Curve = Nothing
            Dim cnt As Integer = -1
            Dim split As Boolean = False
            If Not DA.GetData(0, crv) Then Return
            If Not DA.GetData(1, cnt) Then Return
            If Not DA.GetData(2, split) Then Return

            items = Me.Compute(crv, cnt, split)
        End If

        If items Is Nothing Then Return

        Dim len As Integer = items.Count
        Dim pts As List(Of GH_Point) = New List(Of GH_Point)(len)
        Dim vecs As List(Of GH_Vector) = New List(Of GH_Vector)(len)
        Dim pars As List(Of GH_Number) = New List(Of GH_Number)(len)

        ' Each item fills the same index in all three lists, so point, tangent and parameter stay
        ' paired.
        For Each item As Component_DivideCurve.DivisionItem In items
            pts.Add(New GH_Point(item.Point))
            vecs.Add(New GH_Vector(item.Tangent))
            pars.Add(New GH_Number(item.Parameter))
        Next

        DA.SetDataList(0, pts)
        DA.SetDataList(1, vecs)
        DA.SetDataList(2, pars)
    End Sub

    #End Region

    #Region "公共类型"

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.DivideCurve_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{2162E72E-72FC-4bf8-9459-D4D82FA8AA14}")
        End Get
    End Property

    #End Region

End Class
End Namespace
