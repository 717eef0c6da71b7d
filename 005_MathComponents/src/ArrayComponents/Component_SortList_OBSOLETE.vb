' Earlier sort component with one key input and exactly three optional value inputs A, B and C,
' each paired with an output at the same index. SolveInstance copies the key into an array, sorts
' each non-empty value list against that array through SortList, and only then sorts the array for
' output 0. It is hidden from the toolbar, and Upgrade_SortList swaps existing instances for
' Component_SortList.
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports System.Linq
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.GUI.Canvas
Imports Rhino.Geometry

Namespace ArrayComponents
Public Class Component_SortList_OBSOLETE
    Inherits GH_Component

    Sub New()
        MyBase.New("排序列表", "Sort", "排序数字键值列表。", "集合", "列表")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("键值", "K", "可排序键值列表", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "Optional list to sort synchronously", GH_ParamAccess.list) : pManager.Param(1).Optional = True
        pManager.AddGenericParameter("Values B", "B", "Optional list to sort synchronously", GH_ParamAccess.list) : pManager.Param(2).Optional = True
        pManager.AddGenericParameter("Values C", "C", "Optional list to sort synchronously", GH_ParamAccess.list) : pManager.Param(3).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("列表", "L", "已排序的键值", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "A中已同步排序的值", GH_ParamAccess.list)
        pManager.AddGenericParameter("Values B", "B", "Synchronous values in B", GH_ParamAccess.list)
        pManager.AddGenericParameter("Values C", "C", "Synchronous values in C", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim key As New Generic.List(Of Double)
        Dim listB As New List(Of IGH_Goo)
        Dim listC As New List(Of IGH_Goo)
        Dim listD As New List(Of IGH_Goo)
        ' For each value input that has no sources, DisableGapLogic is called with the same index.
        If Params.Input(1).SourceCount = 0 Then DA.DisableGapLogic(1)
        If Params.Input(2).SourceCount = 0 Then DA.DisableGapLogic(2)
        If Params.Input(3).SourceCount = 0 Then DA.DisableGapLogic(3)
        If (DA.GetDataList(0, key)) Then

            ' An empty key list exits before any output is written.
            If key.Count = 0 Then Exit Sub

            ' This array stays in the original key order until every value list has been sorted
            ' against it.
            Dim deref(key.Count - 1) As Double

            For i As Integer = 0 To key.Count - 1
                deref(i) = key(i)
            Next

            DA.GetDataList(1, listB)
            DA.GetDataList(2, listC)
            DA.GetDataList(3, listD)

            ' Empty value lists become Nothing and are skipped, so their outputs are never
            ' assigned.
            If listB.Count = 0 Then listB = Nothing
            If listC.Count = 0 Then listC = Nothing
            If listD.Count = 0 Then listD = Nothing

            If listB IsNot Nothing Then
                SortList(DA, deref, listB, 1)
            End If
            If listC IsNot Nothing Then
                SortList(DA, deref, listC, 2)
            End If
            If listD IsNot Nothing Then
                SortList(DA, deref, listD, 3)
            End If

            'finally, sort the key
            Array.Sort(deref)
            DA.SetDataList(0, deref)

        End If
    End Sub

    ''' <summary>
    ''' Sorts one value list by a copy of the key and writes it to output param_index. For example,
    ''' key {2,0,1} with values {a,b,c} gives {b,c,a}. On a length mismatch, only an error is added
    ''' and that output is left unset.
    ''' </summary>
    Protected Sub SortList(ByVal DA As IGH_DataAccess, ByVal key() As Double, ByVal values As List(Of IGH_Goo), ByVal param_index As Integer)
        If key.Length <> values.Count Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "键键和值列表的长度不同，同步排序是不可能的")
        Else
            Dim key_copy(key.Length - 1) As Double
            ' The copy keeps the shared key array unsorted for the remaining value lists.
            Array.Copy(key, key_copy, key.Length)

            'then sort
            Dim values_arr() As IGH_Goo = values.ToArray
            Array.Sort(key_copy, values_arr)

            'convert values_arr back to a list
            Dim sorted_values As New List(Of IGH_Goo)
            sorted_values.AddRange(values_arr)

            'set the result
            DA.SetDataList(param_index, sorted_values)
        End If
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Sort_24x24
        End Get
    End Property

    ''' <summary>
    ''' Upgrade_SortList uses this GUID to find old instances and swap them for the current
    ''' component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{2B2628EA-3F43-4ce9-8435-9A045D54B5C6}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return MyBase.Description & _
            "要排序的事物必须首先能被比较。大多数类型的数据是不可比较的，数值和字符串几乎是唯一的例外。" & _
            "若你想排序其他类型的数据，比如曲线，你需要首先创建一个键值列表。<BR><BR>" & vbCrLf & _
            "假设我们想按长度对曲线列表进行排序。我们需要做的第一件事就是创建一个新的数值列表来表示每条曲线的长度：<BR><BR>" & vbCrLf & _
            "曲线={<i>L,XS,M,XXL,S,XL</i>}<BR>" & vbCrLf & _
            "长度={<i>25,1,10,65,3,40</i>}<BR><BR>" & vbCrLf & _
            "现在我们可以对数值进行排序，并同步对曲线进行排序：<BR><BR>" & vbCrLf & _
            "长度={<i>1,3,10,25,40,65</i>}<BR>" & vbCrLf & _
            "曲线={<i>XS,S,M,L,XL,XXL</i>}"
        End Get
    End Property

End Class
End Namespace
