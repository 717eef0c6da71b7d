' Grasshopper component that reports whether A is strictly larger than B, and whether it is larger
' or equal. It uses InfinityComparer.Compare for the classification. B defaults to 0, so with only
' A connected it tests A against zero.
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
''' This comparison operator tests whether A is larger than (or equal to) B.
'''     When dealing with floating point numbers extreme care is desired.
''' </summary>
Public Class Component_LargerThan
  Inherits GH_Component
  Implements IGH_InitCodeAware

#Region "Constructor"
  Public Sub New()
    MyBase.New("大于", "Larger", "大于(或等于)", "数学", "运算符")
  End Sub
#End Region

#Region "Public Properties"
  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.quarternary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{30D58600-1AAB-42db-80A3-F1EA6C4269A0}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
    Get
      Return My.Resources.LargerThan_24x24
    End Get
  End Property
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Init code is assigned to input index 1, which is B.
  ''' </summary>
  Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
    Me.AssignInitCodeToInputParameter(1, code)
  End Sub
#End Region

#Region "Protected Methods"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    pManager.AddNumberParameter("第一个数值", "A", "要测试的数值", GH_ParamAccess.item)
    pManager.AddNumberParameter("第二个数值", "B", "要对应测试的数值", GH_ParamAccess.item, 0.0)
  End Sub
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddBooleanParameter("大于", ">", "True为A>B", GH_ParamAccess.item)
    pManager.AddBooleanParameter("… 或等于", ">=", "True为A>=B", GH_ParamAccess.item)
  End Sub


  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim A As Double, B As Double
    ' Missing data on either input stops the solve with no outputs set.
    If Not DA.GetData(0, A) OrElse Not DA.GetData(1, B) Then Return

    '' Compare the numbers.
    Dim comp As NumberComparison = InfinityComparer.Compare(A, B)

    '' Set all outputs.
    DA.SetData(0, comp = NumberComparison.ALargerThanB)
    ' Any result other than ALargerThanB or AEqualToB makes both outputs False, including
    ' NotComparable for a NaN input. For example, A = +∞ and B = 5 give True, True, while A = 3
    ' and B = 3 give False, True.
    DA.SetData(1, comp = NumberComparison.ALargerThanB OrElse comp = NumberComparison.AEqualToB)
  End Sub
#End Region

End Class
End Namespace
