' Sorts a list of text keys by a chosen culture's ordering and can reorder a parallel list of
' values so that each value stays with its key. The culture is applied by swapping the current
' thread's culture around the sort. This works because the default string comparison used by
' List.Sort and Array.Sort follows that culture.
Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Threading

Namespace StringComponents

''' <summary>
''' Represents a component that can sort a group of text fragments.
''' </summary>
Public Class Component_SortString
  Inherits GH_Component

  Public Sub New()
    MyBase.New("排序文本",
    "TSort",
                   "排序一组文本碎片",
                   "集合",
                   "文本")
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{CEC16C67-7B8B-41F7-A5A5-F675177E524B}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.SortString_24x24
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(
  ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddTextParameter(
      "键值", "K",
      "要排序的文本碎片(排序用键值)",
      GH_ParamAccess.list)

    pManager.AddGenericParameter(
      "值", "V",
      "(可选)要同步排序的值",
      GH_ParamAccess.list)

    pManager(1).Optional = True

    pManager.AddCultureParameter(
      "文化", "C",
      "文化排序规则",
      GH_ParamAccess.item,
      CultureInfo.InvariantCulture)

  End Sub

  Protected Overrides Sub RegisterOutputParams(
  ByVal pManager As GH_Component.GH_OutputParamManager)

    pManager.AddTextParameter(
      "键值", "K",
      "已排序的文本碎片",
      GH_ParamAccess.list)

    pManager.AddGenericParameter(
      "值", "V",
      "已排序的值",
      GH_ParamAccess.list)

  End Sub

  Protected Overrides Sub SolveInstance(
  ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

    Dim keys As New List(Of String)
    Dim values As New List(Of Goo.IGH_Goo)
    Dim culture As CultureInfo = Nothing

    If Not DA.GetDataList(0, keys) Then Return
    DA.GetDataList(1, values)
    If Not DA.GetData(2, culture) Then Return

    ' An empty key list sets no outputs.
    If keys.Count = 0 Then Return

    ' A value list whose length differs from the key list is reported as an error and dropped. The
    ' keys are still sorted, and V comes out empty.
    If values.Count > 0 Then
      If values.Count <> keys.Count Then
        Me.AddRuntimeMessage(
          GH_RuntimeMessageLevel.Error,
          "你必须提供相同量的键值和值")
        values.Clear()
      End If
    End If

    'Sort the keys under the requested culture by
    'temporarily switching the culture of this thread
    Dim initialculture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Thread.CurrentThread.CurrentCulture = culture

    If values.Count = 0 Then
      keys.Sort()
      ' The thread culture is restored before outputs are set, so later code on this thread sees
      ' the original culture.
      Thread.CurrentThread.CurrentCulture = initialculture
      DA.SetDataList(0, keys)
      DA.SetDataList(1, New List(Of Goo.IGH_Goo))
      Return
    End If

    Dim k As String() = keys.ToArray()
    Dim v As Goo.IGH_Goo() = values.ToArray()
    ' Array.Sort with two arrays moves each value in v exactly as its key in k moves. For example,
    ' keys b, a, c with values 1, 2, 3 give a, b, c and 2, 1, 3.
    Array.Sort(k, v)
    Thread.CurrentThread.CurrentCulture = initialculture
    DA.SetDataList(0, k)
    DA.SetDataList(1, v)

  End Sub

End Class

End Namespace
