' Builds a single data-tree branch path from a list of integers. SolveInstance reads the whole
' index list in one call, unwraps each GH_Integer into a plain Integer, and outputs the resulting
' GH_Path wrapped as one GH_StructurePath item.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_ConstructBranchPath
  Inherits GH_Component

  Sub New()
    MyBase.New("构造路径", "路径", "构造一个数据树分枝路径", "集合", "树")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddIntegerParameter("索引", "I", "分枝路径索引", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddPathParameter("分枝", "B", "分枝路径", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim indices As New List(Of GH_Integer)
    ' A failed read or an empty list ends the iteration with no output, so an empty path is never
    ' produced.
    If Not DA.GetDataList(0, indices) OrElse indices.Count = 0 Then Exit Sub

    Dim intIdx As New List(Of Integer)
    For Each itm As GH_Integer In indices
      intIdx.Add(itm.Value)
    Next

    ' The indices keep their list order as path levels; for example, the list 0, 2, 1 becomes the
    ' path {0;2;1}.
    Dim path As New GH_Path(intIdx.ToArray)

    DA.SetData(0, New GH_StructurePath(path))
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.septenary Or GH_Exposure.obscure
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.PathCompose_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{946CB61E-18D2-45e3-8840-67B0EFA26528}")
    End Get
  End Property
End Class
End Namespace
