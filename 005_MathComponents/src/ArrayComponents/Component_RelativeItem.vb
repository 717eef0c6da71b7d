' Pairs each item of a data tree with another item of the same tree, located by a relative offset
' mask. SolveInstance parses the mask into a GH_PathOffset and applies the two wrap flags to it.
' It then walks every item, asking OffsetPath for the partner's path and index. Both items of each
' pair are appended under the first item's path, so the two outputs line up item for item.
' BeforeSolveInstance resets the offset-method fields before the iterations start.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_RelativeItem
  Inherits GH_Component

  Private ReadOnly _methodPath As List(Of OffsetMethod)
  Private _methodIndex As OffsetMethod

  Sub New()
    MyBase.New("相对项", "RelItem", "从数据树中检索相对项组合", "集合", "树")
    _methodPath = New List(Of OffsetMethod)
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("树", "T", "要在其上操作的树", GH_ParamAccess.tree)
    pManager.AddTextParameter("偏移", "O", "项组合的相对偏移", GH_ParamAccess.item)
    pManager.AddBooleanParameter("换行路径", "Wp", "当路径超出界限时，对其进行换行", GH_ParamAccess.item, False)
    pManager.AddBooleanParameter("换行项", "Wi", "当项超出界限时，对其进行换行", GH_ParamAccess.item, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddGenericParameter("项A", "A", "树项", GH_ParamAccess.tree)
    pManager.AddGenericParameter("项B", "B", "相对于A的树项", GH_ParamAccess.tree)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.senary Or GH_Exposure.obscure
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{FAC0D5BE-E3FF-4bbb-9742-EC9A54900D41}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.RelativeItem_24x24
    End Get
  End Property

  ''' <summary>
  ''' Runs once per solution before the SolveInstance iterations, so state from an earlier solution
  ''' does not carry into this one.
  ''' </summary>
  Protected Overrides Sub BeforeSolveInstance()
    _methodPath.Clear()
    _methodIndex = OffsetMethod.None
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim Offset As String = Nothing
    If Not DA.GetData(1, Offset) Then Exit Sub
    Dim localOffset As String = Offset.ToUpperInvariant
    ' The upper-cased mask is tested for these keywords in any letter case. A match turns off gap
    ' logic and ends the iteration before any tree is read, so no output is written.
    If localOffset.Contains("WRAP") OrElse localOffset.Contains("NOWRAP") _
      OrElse localOffset.Contains("CLIP") OrElse localOffset.Contains("FLIP") Then
      DA.DisableGapLogic()
      Exit Sub
    End If

    'Gather all data
    Dim tree As GH_Structure(Of IGH_Goo) = Nothing
    Dim pathWrap As Boolean = False
    Dim itemWrap As Boolean = False
    If Not DA.GetDataTree(0, tree) Then Exit Sub
    If Not DA.GetData(2, pathWrap) Then Exit Sub
    If Not DA.GetData(3, itemWrap) Then Exit Sub

    ' A mask that cannot be parsed stops the iteration with an error message. The wrap flags only
    ' matter once a parsed offsetter exists.
    Dim offsetter As GH_PathOffset = GH_PathOffset.ParseString(Offset)
    If offsetter Is Nothing Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移掩码不是有效值")
      Exit Sub
    End If
    offsetter.PathWrap = pathWrap
    offsetter.ItemWrap = itemWrap

    Dim itemStreamA As New GH_Structure(Of IGH_Goo)
    Dim itemStreamB As New GH_Structure(Of IGH_Goo)

    For i As Integer = 0 To tree.PathCount - 1
      Dim path As GH_Path = tree.Path(i)
      For j As Integer = 0 To tree.Branches(i).Count - 1
        Dim pB As GH_Path = Nothing
        Dim jb As Integer

        ' The same tree is both source and target. Pairs for which OffsetPath returns False are
        ' dropped from both outputs, so the two outputs always hold the same number of items per
        ' path.
        If offsetter.OffsetPath(path, j, tree, pB, jb) Then
          Dim vA As IGH_Goo = tree(path)(j)
          Dim vB As IGH_Goo = tree(pB)(jb)

          ' B's item is stored under A's path, not its own. For example, if branch {0} holds a, b,
          ' c and OffsetPath pairs a with b and b with c, output A holds a, b and output B holds
          ' b, c, both under {0}.
          itemStreamA.Append(vA, path)
          itemStreamB.Append(vB, path)
        End If
      Next
    Next

    DA.SetDataTree(0, itemStreamA)
    DA.SetDataTree(1, itemStreamB)

  End Sub
End Class
End Namespace
