' Finds the position of one item in a list. SolveInstance reads the list and the search item, then
' returns the zero-based index of the first matching entry, or -1 when nothing matches.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_ItemIndex
  Inherits GH_Component

  Sub New()
    MyBase.New("项索引", "索引", "检索列表中某个项的索引。", "集合", "列表")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("列表", "L", "要搜索的列表", GH_ParamAccess.list)
    pManager.AddGenericParameter("项", "i", "要用于搜索的项", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddIntegerParameter("索引", "i", "列表中项的索引，若未找到项，则返回-1。", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim list As New List(Of IGH_Goo)
    Dim itm As IGH_Goo = Nothing

    If Not DA.GetDataList(0, list) Then Exit Sub
    If Not DA.GetData(1, itm) Then Exit Sub

    ' An empty list gives -1 without searching.
    If list.Count = 0 Then
      DA.SetData(0, -1)
      Exit Sub
    End If

    ' List.IndexOf compares items through their Equals method, so whether two goo wrappers holding
    ' equal values match depends on that implementation. Only the first match is reported.
    DA.SetData(0, list.IndexOf(itm))
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.primary Or GH_Exposure.obscure
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.ItemIndex_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{A759FD55-E6BE-4673-8365-C28D5B52C6C0}")
    End Get
  End Property
End Class
End Namespace
