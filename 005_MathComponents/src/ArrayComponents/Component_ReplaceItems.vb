' Overwrites list items at given indices and returns the list, usually at its original length. A
' single index writes all items as a run starting there, and any that pass the end are appended.
' Several indices take one item each, with a single item (or a null when none is given) repeated
' to match. With W true, indices wrap over the list length; otherwise out-of-range indices are
' errors. With no indices the list passes through unchanged.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
  Public Class Component_ReplaceItems
    Inherits GH_Component
    Public Sub New()
      MyBase.New("替换项", "替换", "替换列表中的某些项。", "集合", "列表")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("列表", "L", "要修改的列表", GH_ParamAccess.list)
      pManager.AddGenericParameter("项", "I", "要替换的项。若无项提供，则会插入空值。", GH_ParamAccess.list)
      pManager.AddIntegerParameter("索引", "i", "每个项的替换索引", GH_ParamAccess.list)
      pManager.AddBooleanParameter("换行", "W", "若true，索引将被换行", GH_ParamAccess.item, False)
      pManager(1).Optional = True
      pManager(2).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("列表", "L", "已替换值的列表", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim list As New List(Of IGH_Goo)
      Dim items As New List(Of IGH_Goo)
      Dim indices As New List(Of Integer)
      Dim wrap As Boolean = False
      If DA.GetDataList(0, list) Then
        DA.GetDataList(1, items)
        DA.GetDataList(2, indices)
        If DA.GetData(3, wrap) Then
          ' An empty list is rejected even with W false, because it has no existing item to
          ' replace.
          If (list.Count = 0) Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法替换空列表中的值。")
          ElseIf (indices.Count = 0) Then
            DA.SetDataList(0, list)
          Else
            Dim i As Integer
            If (items.Count = 0) Then
              items.Add(Nothing)
            End If
            If ((items.Count = 1) AndAlso (indices.Count > 1)) Then
              While (items.Count <> indices.Count)
                items.Add(items(0))
              End While
            End If
            If (indices.Count = 1) Then
              If wrap Then
                ' Unlike insertion, the wrap range here is Count, because only existing positions
                ' can be replaced.
                indices(0) = GH_MathUtil.WrapInteger(indices(0), list.Count)
              End If
              If (indices(0) < 0) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "不允许负指数")
              ElseIf (indices(0) >= list.Count) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "索引太大，它必须已存在于原始列表中")
              Else
                ' Only the start index has to exist; a run longer than the remaining items grows
                ' the list. Example: {A,B,C} with index 2 and items {X,Y} gives {A,B,X,Y}.
                For i = 0 To (items.Count - 1)
                  If (list.Count > (indices(0) + i)) Then
                    list((indices(0) + i)) = items(i)
                  Else
                    list.Add(items(i))
                  End If
                Next
                DA.SetDataList(0, list)
              End If
            ElseIf (items.Count <> indices.Count) Then
              Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你应该提供等量的项和索引。")
            Else
              ' Replacements are applied in index-list order, so a repeated index keeps the last
              ' item given for it. Without wrapping, the first out-of-range index stops the solve
              ' with no output.
              For i = 0 To (indices.Count - 1) Step 1
                Dim number As Integer = indices(i)
                If ((number < 0) OrElse (number >= list.Count)) Then
                  If wrap Then
                    number = GH_MathUtil.WrapInteger(number, list.Count)
                  Else
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("索引[{0}]超出范围", number))
                    Return
                  End If
                End If
                list(number) = items(i)
              Next
              DA.SetDataList(0, list)
            End If
          End If
        End If
      End If
    End Sub


    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{7A218BFB-B93D-4c1f-83D3-5A0B909DD60B}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return (GH_Exposure.primary Or GH_Exposure.obscure)
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.ItemReplace_24x24
      End Get
    End Property
  End Class
End Namespace
