' Emits every item of the input list N times in list order, sending each item through a separate
' SetData call on an item-access output. A negative N raises a warning, and N = 0 or an empty list
' produces nothing. The component is hidden from the toolbar and has no icon.
Imports System.Collections.Generic
Imports Grasshopper.Kernel

Namespace ArrayComponents
  Public Class Component_DuplicateData_OBSOLETE
    Inherits GH_Component
    '
    ' Methods
    '
    Public Sub New()
      MyBase.New("Duplicate data [OBSOLETE]", "Dup", "Duplicates some data a number of times", "集合", "序列")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("数据", "D", "The data to duplicate", GH_ParamAccess.list)
      pManager.AddIntegerParameter("数值", "N", "Number of times to duplicate the data", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("数据", "D", "The duplicated data", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim count As Integer = Integer.MinValue
      If DA.GetData(1, count) Then
        If (count < 0) Then
          MyBase.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Cannot make a negative number of copies.")
        Else
          Dim list As New List(Of Object)
          If (DA.GetDataList(0, list) AndAlso (list.Count <> 0)) Then
            ' The outer loop counts rounds and the inner loop walks the list, so D = {A,B} with N
            ' = 3 produces the calls A,B,A,B,A,B.
            For index As Integer = 1 To count
              For Each value As Object In list
                DA.SetData(0, value)
              Next
            Next
          End If
        End If
      End If
    End Sub


    '
    ' Properties
    '
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{E6E344AA-F45B-43d5-A2D9-9CF8E8E608DC}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
  End Class
End Namespace
