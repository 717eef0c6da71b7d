' Routes a whole input list to one of two outputs chosen by a single boolean. When the flag is
' True, every item goes to output T; when it is False, every item goes to output F, and the other
' output gets nothing. Nothing is emitted unless both the flag and the list are read. The
' component is hidden from the toolbar and has no icon.
Imports System.Collections.Generic
Imports Grasshopper.Kernel

Namespace ArrayComponents
  Public Class Component_BooleanDataSplit_OBSOLETE
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Split [OBSOLETE]", "Split", "这个电池是过时的。它已被取代", "集合", "序列")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("数据", "D", "Input data stream", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Boolean", "B", "Boolean evaluation flag", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("False", "F", "Output stream in case of B = False", GH_ParamAccess.item)
      pManager.AddGenericParameter("True", "T", "Output stream in case of B = True", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' The flag is read before the list, so a missing flag skips reading the data entirely. Items
    ''' are handed to an item-access output through one SetData call each.
    ''' </summary>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim flag As Boolean = False
      If DA.GetData(1, flag) Then
        Dim list As New List(Of Object)
        If DA.GetDataList(0, list) Then
          If flag Then
            For Each value As Object In list
              DA.SetData(1, value)
            Next
          Else
            For Each value2 As Object In list
              DA.SetData(0, value2)
            Next
          End If
        End If
      End If
    End Sub

    '
    ' Properties
    '
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Hidden exposure keeps the component off the toolbar panels, while documents that already
        ' contain it can still load it through its GUID.
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{FBCF0D42-C9A5-4ca5-8D5B-567FB54ABC43}")
      End Get
    End Property
  End Class
End Namespace
