' Trims the lowest and highest values from a list of numbers, cutting the same count from each end
' of the sorted list. The surviving GH_Number items are output as a new list. Hidden exposure
' keeps the component off the toolbar.
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace OperatorComponents
  Public Class Component_Truncate_OBSOLETE
    Inherits GH_Component
#Region "Component Information"
    ''' <summary>
    ''' Initializes a new instance of the Truncate_OBSOLETE class.
    ''' </summary>
    Public Sub New()
      MyBase.New("截短", "Trunc", "执行数字极值的截断", "Scalar", "实用")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddNumberParameter("输入", "I", "Input values for mass addition", GH_ParamAccess.list)
      pManager.AddNumberParameter("截短系数", "t", "截短系数。必需须介于0.0(无截短)和1.0之间(全部截短)", GH_ParamAccess.item, 0.0)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("结果", "T", "已截短的集合", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Component Solution"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Input variables
      Dim values As New List(Of GH_Number)
      Dim rgTruncate As GH_Number = Nothing

      ' Access input data
      If Not DA.GetDataList(0, values) Then Return
      ' Both inputs must be read, and an empty list gives no output.
      If Not DA.GetData(1, rgTruncate) Then Return

      If values.Count = 0 Then Return

      ' set up result list
      Dim constrained As New List(Of GH_Number)(values.Count)
      ' Sorting a separate list leaves the input list's order alone.
      constrained.AddRange(values)

      Dim truncateValue As Double = rgTruncate.Value

      ' The factor is clamped to the range 0 to 1, and exactly 1 gives no output.
      truncateValue = Math.Max(truncateValue, 0.0)
      truncateValue = Math.Min(truncateValue, 1.0)

      If truncateValue = 1.0 Then Return

      ' The count is half the factor times the list size, rounded by Convert.ToInt32 with halves
      ' going to even: 5 items at factor 0.5 give 1.25, so 1 item is cut from each end.
      Dim truncateCount As Int32 = Convert.ToInt32(truncateValue * 0.5 * constrained.Count)
      constrained.Sort()

      Dim output As New List(Of GH_Number)
      ' Keeps indices truncateCount through Count - 1 - truncateCount, which is sorted items 1 to
      ' 3 in the example above. When the count reaches half the list, as with 4 items at factor
      ' 0.9, the loop runs no times and the output is empty.
      For i As Int32 = truncateCount To constrained.Count - 1 - truncateCount
        output.Add(constrained(i))
      Next

      DA.SetDataList(0, output)
    End Sub


#End Region

#Region "Component Exposure & Appearance"
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{A8DE2000-073D-412d-A0B2-3A4894BA71F8}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.BoxPlot_24x24
      End Get
    End Property
#End Region
  End Class
End Namespace
