' Reports the structure of a data tree: every branch path, the item count of each branch, and the
' number of branches. SolveInstance reads the whole tree at once and walks its branches by
' position. It fills the path and length lists in the same order, so entry i of each describes the
' same branch.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_TreeStatistics
  Inherits GH_Component
  Sub New()
    MyBase.New("树统计", "TStat", "获取有关数据树的一些统计信息。", "集合", "树")
  End Sub
  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.primary Or GH_Exposure.obscure
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.DataTreeStatistics_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{99BEE19D-588C-41a0-B9B9-1D00FB03EA1A}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("树", "T", "要分析的数据树", GH_ParamAccess.tree)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddPathParameter("路径", "P", "此树的全部路径", GH_ParamAccess.list)
    pManager.AddIntegerParameter("长度", "L", "此树中每个分枝的长度", GH_ParamAccess.list)
    pManager.AddIntegerParameter("总数", "C", "此树中分枝数和路径数", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim toAnalyse As GH_Structure(Of IGH_Goo) = Nothing

    ' A failed tree read writes nothing. A successful read always writes all three outputs.
    If DA.GetDataTree(0, toAnalyse) Then
      Dim paths As New List(Of GH_Path)
      Dim lengths As New List(Of Integer)
      Dim count As Integer = 0

      ' A tree that comes back as Nothing gives two empty lists and a count of 0.
      If toAnalyse IsNot Nothing Then
        count = toAnalyse.PathCount
        Dim i As Integer
        For i = 0 To count - 1
          paths.Add(toAnalyse.Path(i))
          lengths.Add(toAnalyse.Branch(i).Count)
        Next
      End If

      ' Lengths are matched to paths by position. For example, branches {0} with 3 items and {1}
      ' with 5 items give paths {0}, {1}, lengths 3, 5 and count 2.
      DA.SetDataList(0, paths)
      DA.SetDataList(1, lengths)
      DA.SetData(2, count)
    End If
  End Sub
End Class
End Namespace
