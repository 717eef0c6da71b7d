' Counts the items in a list. SolveInstance reads the whole list per iteration and outputs its
' Count as one integer. HelpDescription extends the component description with a note on
' zero-based indexing.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_ListLength
  Inherits GH_Component

  Sub New()
    MyBase.New("列表长度", "Lng", "测量一个列表的长度。", "集合", "列表")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
  End Sub
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddIntegerParameter("长度", "L", "L中项数", GH_ParamAccess.item)
  End Sub
  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim list As New List(Of IGH_Goo)
    ' A failed list read leaves the output empty instead of writing 0.
    If Not DA.GetDataList(0, list) Then Exit Sub
    DA.SetData(0, list.Count)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.ListLength_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{1817FD29-20AE-4503-B542-F0FB651E67D7}")
    End Get
  End Property
  ''' <summary>
  ''' The help text is the base description followed by the extra indexing explanation, joined with
  ''' no separator.
  ''' </summary>
  Protected Overrides ReadOnly Property HelpDescription() As String
    Get
      Return MyBase.Description + _
             "列表中的元素由其索引标识。第一个元素存储在索引0，第二个元素存储在索引1，依此类推。列表中最大的索引等于列表的长度减1。"
    End Get
  End Property
End Class
End Namespace
