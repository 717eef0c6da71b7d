' Sorts text keys and can carry a parallel list of values along with them. The flow matches the
' culture-aware sort, except that there is no culture input. Its hidden exposure keeps it off the
' toolbar, while its GUID still identifies it in saved documents.
Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Collections.Generic

Namespace StringComponents

''' <summary>
''' Represents an 'obsolete' component that could be used to sort a list of text fragments.
''' </summary>
Public Class Component_SortString_OBSOLETE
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
      Return GH_Exposure.hidden Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{1FF80A00-1B1D-4fb3-926A-0C246261FC55}")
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

    If Not DA.GetDataList(0, keys) Then Return
    DA.GetDataList(1, values)

    If keys.Count = 0 Then Return

    ' Values are optional. When given, their count must match the key count; otherwise an error is
    ' reported and only the keys are sorted, with an empty V.
    If values.Count > 0 Then

      If values.Count <> keys.Count Then
        Me.AddRuntimeMessage(
        GH_RuntimeMessageLevel.Error,
          "你必须提供相同量的键值和值")
        values.Clear()
      End If

    End If

    If values.Count = 0 Then
      ' No culture is set here, so the order follows whatever culture the running thread already
      ' has.
      keys.Sort()
      DA.SetDataList(0, keys)
      DA.SetDataList(1, New List(Of Goo.IGH_Goo))
      Return
    End If

    Dim k As String() = keys.ToArray()
    Dim v As Goo.IGH_Goo() = values.ToArray()
    ' Each value moves with its key: keys b, a with values 1, 2 give a, b and 2, 1.
    Array.Sort(k, v)

    DA.SetDataList(0, k)
    DA.SetDataList(1, v)

  End Sub

End Class

End Namespace
