Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.ComponentModel

Namespace OperatorComponents
''' <summary>
''' This comparison operator tests for similarity. User specifies similarity threshold.
'''     When dealing with floating point numbers, care should be taken!
'''     This component refuses to execute when given special values such as NaN or Infinity.
''' </summary>
Public Class Component_Similarity
  Inherits GH_Component
  Implements IGH_InitCodeAware

#Region "Constructor"
  Public Sub New()
    MyBase.New("相似", "Similar", "测试两个数值的相似性", "数学", "运算符")
  End Sub
#End Region

#Region "Public Properties"
  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.quarternary Or GH_Exposure.hidden
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{40177D8A-A35C-4622-BCA7-D150031FE427}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.Similarity_24x24
    End Get
  End Property
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Init code typed on the canvas is assigned to B, the second input.
  ''' </summary>
  Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
    Me.AssignInitCodeToInputParameter(1, code)
  End Sub
#End Region

#Region "Protected Methods"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    pManager.AddNumberParameter("第一个数值", "A", "要比较的数值", GH_ParamAccess.item)
    pManager.AddNumberParameter("第二个数值", "B", "要被比较的数值", GH_ParamAccess.item)
    ' T is a percentage, not a fraction. The default of 0.1 means 0.1%.
    pManager.AddNumberParameter("阈值", "T%", "假设的低于A和B相似度的百分比(0%~100%)", GH_ParamAccess.item, 0.1)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddBooleanParameter("相似", "=", "True为A≈B", GH_ParamAccess.item)
    pManager.AddNumberParameter("绝对偏差", "dt", "A和B之间的绝对偏差", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim A As Double = Double.NaN
    Dim B As Double = Double.NaN
    Dim T As Double = Double.NaN
    If Not DA.GetData(0, A) OrElse Not DA.GetData(1, B) OrElse Not DA.GetData(2, T) Then Return

    '' General input error control.
    If Not Rhino.RhinoMath.IsValidDouble(A) OrElse Not Rhino.RhinoMath.IsValidDouble(B) OrElse Not Rhino.RhinoMath.IsValidDouble(T) Then Return

    '' First, check if the numbers are absolutely equal. The threshold does not need to be used for that.
    If A = B Then
      DA.SetData(0, True)
      DA.SetData(1, 0.0)
      Return
    End If

    Dim dt As Double = Math.Abs(A - B)
    ' T * 0.01 turns the percentage into a fraction. Abs makes a negative A, B or T act like its
    ' magnitude.
    Dim maxAdt As Double = Math.Abs(A * (T * 0.01))
    Dim maxBdt As Double = Math.Abs(B * (T * 0.01))

    '' Check if both numbers are similar.
    If dt <= maxAdt OrElse dt <= maxBdt Then
      DA.SetData(0, True)
      DA.SetData(1, dt)
    Else
      DA.SetData(0, False)
      DA.SetData(1, dt)
    End If
  End Sub
#End Region

End Class
End Namespace
