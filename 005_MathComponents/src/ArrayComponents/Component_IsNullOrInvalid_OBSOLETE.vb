' Flags null and invalid items across a whole data tree in a single pass, branch by branch.
' SolveInstance reads the entire input tree at once and clears both output trees. It then appends
' one boolean per input item, so each output keeps the input's paths and branch lengths. The
' results go straight into the outputs' volatile data instead of through SetData.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_IsNullOrInvalid_OBSOLETE
  Inherits GH_Component

  Sub New()
    MyBase.New("空值项", "Null", "测试数据项有无空值或无效", "集合", "列表")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("项", "I", "Items to test", GH_ParamAccess.tree)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddBooleanParameter("空值标志", "N", "若True，项为空值", GH_ParamAccess.item)
    pManager.AddBooleanParameter("无效标志", "X", "若True，项无效", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    ' Gap logic is turned off because this single call covers the whole tree.
    DA.DisableGapLogic()
    ' Our cheat solution :o)
    Dim itms As GH_Structure(Of IGH_Goo) = Nothing
    DA.GetDataTree(0, itms)

    ' The output trees are cleared and filled directly. Each boolean therefore lands on the same
    ' path and index as its source item.
    Dim tree1 As GH_Structure(Of GH_Boolean) = DirectCast(Params.Output(0).VolatileData, GH_Structure(Of GH_Boolean))
    Dim tree2 As GH_Structure(Of GH_Boolean) = DirectCast(Params.Output(1).VolatileData, GH_Structure(Of GH_Boolean))

    tree1.Clear()
    tree2.Clear()

    For i As Integer = 0 To itms.PathCount - 1
      Dim p As GH_Path = itms.Path(i)
      Dim branch As List(Of IGH_Goo) = itms.Branch(p)
      Dim xr As New List(Of GH_Boolean)(branch.Count)
      Dim nl As New List(Of GH_Boolean)(branch.Count)

      For j As Integer = 0 To branch.Count - 1
        ' A null item sets both flags. A present item sets only the second flag, and only when it
        ' is invalid.
        If branch(j) Is Nothing Then
          xr.Add(New GH_Boolean(True))
          nl.Add(New GH_Boolean(True))
        Else
          xr.Add(New GH_Boolean(False))
          nl.Add(New GH_Boolean(Not branch(j).IsValid))
        End If
      Next
      ' The first output gets the null flags and the second gets the null-or-invalid flags, each
      ' under the source branch's path.
      tree1.AppendRange(xr, p)
      tree2.AppendRange(nl, p)
    Next
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.hidden ' Hide
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.IsNull_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{66FBAAE1-0FCF-4dbf-BCBA-4395D8F6A3E6}")
    End Get
  End Property
End Class
End Namespace
