' Pairs items of one data tree with items of a second tree, located by a relative offset mask.
' SolveInstance reads both trees, parses the mask into a GH_PathOffset and sets its wrap flags. It
' walks every item of tree A and uses OffsetPath to find the matching path and index in tree B.
' Matched pairs are appended under A's path in both outputs.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_RelativeItem2
  Inherits GH_Component

  Sub New()
    MyBase.New("相对项", "RelItem2", "从两个数据树中检索相对项组合", "集合", "树")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("树A", "A", "第一个数据树", GH_ParamAccess.tree)
    pManager.AddGenericParameter("树B", "B", "第二个数据树", GH_ParamAccess.tree)
    pManager.AddTextParameter("偏移", "O", "项组合的相对偏移", GH_ParamAccess.item)
    pManager.AddBooleanParameter("换行路径", "Wp", "当路径超出界限时，对其进行换行", GH_ParamAccess.item, False)
    pManager.AddBooleanParameter("换行项", "Wi", "当项超出界限时，对其进行换行", GH_ParamAccess.item, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddGenericParameter("项A", "A", "树A中的项", GH_ParamAccess.tree)
    pManager.AddGenericParameter("项B", "B", "树B中的相对项", GH_ParamAccess.tree)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.senary Or GH_Exposure.obscure
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{2653B135-4DF1-4a6b-820C-55E2AD3BC1E0}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.RelativeItem2_24x24
    End Get
  End Property
  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    'Gather all data
    Dim treeA As GH_Structure(Of IGH_Goo) = Nothing
    Dim treeB As GH_Structure(Of IGH_Goo) = Nothing
    Dim Offset As String = Nothing
    Dim pathWrap As Boolean = False
    Dim itemWrap As Boolean = False

    ' Any failed read, including either wrap flag, ends the iteration with no output.
    If Not DA.GetDataTree(0, treeA) Then Exit Sub
    If Not DA.GetDataTree(1, treeB) Then Exit Sub
    If Not DA.GetData(2, Offset) Then Exit Sub
    If Not DA.GetData(3, pathWrap) Then Exit Sub
    If Not DA.GetData(4, itemWrap) Then Exit Sub

    Dim offsetter As GH_PathOffset = GH_PathOffset.ParseString(Offset)
    If offsetter Is Nothing Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移掩码不是有效值")
      Exit Sub
    End If
    offsetter.PathWrap = pathWrap
    offsetter.ItemWrap = itemWrap

    Dim itemStreamA As New GH_Structure(Of IGH_Goo)
    Dim itemStreamB As New GH_Structure(Of IGH_Goo)

    ' Only tree A is iterated. Items of tree B that no offset from A reaches never appear in the
    ' output.
    For i As Integer = 0 To treeA.PathCount - 1
      Dim pA As GH_Path = treeA.Path(i)
      For j As Integer = 0 To treeA.Branches(i).Count - 1
        Dim pB As GH_Path = Nothing
        Dim jb As Integer

        ' Offsets are resolved against tree B, so pB and jb index into B while pA and j index into
        ' A. A False result drops the pair from both outputs.
        If offsetter.OffsetPath(pA, j, treeB, pB, jb) Then
          Dim vA As IGH_Goo = treeA(pA)(j)
          Dim vB As IGH_Goo = treeB(pB)(jb)

          ' Both values use A's path. The two outputs therefore share the same paths and item
          ' counts, even when B's matching item came from a different branch.
          itemStreamA.Append(vA, pA)
          itemStreamB.Append(vB, pA)
        End If
      Next
    Next

    DA.SetDataTree(0, itemStreamA)
    DA.SetDataTree(1, itemStreamB)
  End Sub
End Class
End Namespace
