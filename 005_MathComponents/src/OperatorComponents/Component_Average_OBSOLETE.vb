' Computes the arithmetic, geometric and harmonic means of a list of numbers, each to its own
' output, solved in that order. A set the geometric mean cannot handle skips only that output. A
' set the harmonic mean cannot handle ends the solution, keeping whatever outputs were already
' set. Hidden exposure keeps the component off the toolbar.
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports MathComponents.ColourComponents

Namespace OperatorComponents
  Public Class Component_Average_OBSOLETE
    Inherits GH_Component
#Region "Component Information"
    ''' <summary>
    ''' Initializes a new instance of the Average_OBSOLETE class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Mean", "Mean", "Solves statistical means and averages for a set of numbers", "Scalar", "实用")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddNumberParameter("输入", "I", "Input values for mean calculation", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("算术平均值", "AM", "全部输入值的算术平均值", GH_ParamAccess.item)
      pManager.AddNumberParameter("Geometric mean", "GM", "Geometric mean of all input values", GH_ParamAccess.item)
      pManager.AddNumberParameter("Harmonic mean", "HM", "Harmonic mean of all input values", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Component Solution"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim values As New List(Of GH_Number)
      If Not DA.GetDataList(0, values) Then Return
      If values.Count = 0 Then Return

      Dim sumTotal As Double

      sumTotal = 0.0
      For Each value As GH_Number In values
        sumTotal += value.Value
      Next
      ' The arithmetic mean is set first, so it survives whatever the later checks reject.
      DA.SetData(0, sumTotal / values.Count)

      sumTotal = 0.0
      ' The geometric mean is taken as the exponential of the mean logarithm, so no large product
      ' is formed: for 2 and 8, (ln 2 + ln 8) / 2 = ln 4, giving 4.
      For Each value As GH_Number In values
        If value.Value <= 0.0 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Geometric mean cannot be solved for sets containing zeroes or negatives.")
          ' A zero or negative value leaves the geometric output unset and jumps straight to the
          ' harmonic mean.
          GoTo HarmonicMean
        Else
          sumTotal += Math.Log(value.Value)
        End If
      Next
      DA.SetData(1, Math.Exp(sumTotal / values.Count))

HarmonicMean:
      sumTotal = 0.0
      For Each value As GH_Number In values
        ' Any value below this threshold, including zero and every negative, ends the solution
        ' with a warning and no harmonic mean.
        If value.Value < 4.94E-321 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Harmonic mean cannot be solved for sets containing zeroes or negatives.")
          Exit Sub
        Else
          sumTotal += 1 / value.Value
        End If
      Next

      ' The harmonic mean is the count divided by the sum of reciprocals: for 1 and 3 that is 2 /
      ' (1 + 1/3) = 1.5.
      DA.SetData(2, values.Count / sumTotal)
      Exit Sub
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
        Return New Guid("{0BB7682F-333C-4bb7-B6FE-91ED2C886100}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.Average_24x24
      End Get
    End Property
#End Region
  End Class


End Namespace
