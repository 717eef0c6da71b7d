' Splits one data-tree branch path into its integer indices. SolveInstance reads a single
' GH_StructurePath and writes the path's index array out as a list, one integer per path level.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_DeconstructBranchPath
  Inherits GH_Component

  Sub New()
    MyBase.New("解构路径", "DPath", "将数据树路径解构为单个整数。", "集合", "树")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddPathParameter("分枝", "B", "分枝路径", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddIntegerParameter("索引", "I", "分枝路径索引", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim structurePath As GH_StructurePath = Nothing
    ' A failed read or a path that reports itself invalid leaves the output empty for this
    ' iteration.
    If Not DA.GetData(0, structurePath) OrElse Not structurePath.IsValid Then Exit Sub
    ' Index order follows the path levels; for example, the path {0;2;1} yields 0, 2, 1.
    DA.SetDataList(0, structurePath.Value.Indices)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.septenary Or GH_Exposure.obscure
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.PathDecompose_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{DF6D9197-9A6E-41a2-9C9D-D2221ACCB49E}")
    End Get
  End Property
End Class
End Namespace
