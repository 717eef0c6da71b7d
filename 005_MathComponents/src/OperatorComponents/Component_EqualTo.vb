' Grasshopper component that reads two numbers A and B, classifies them with
' InfinityComparer.Compare and writes two boolean outputs, equal and not equal. Both outputs
' become False when the pair is not comparable, so the two outputs are not always opposites of
' each other.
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
''' This comparison operator compares for complete equality or inequality.
'''     When dealing with floating point numbers, care should be taken!
''' </summary>
Public Class Component_EqualTo
  Inherits GH_Component
  Implements IGH_InitCodeAware

#Region "Constructor"
  Public Sub New()
    MyBase.New("相等", "Equals", "测试两个数值的相等性", "数学", "运算符")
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
      Return New Guid("{5DB0FB89-4F22-4f09-A777-FA5E55AED7EC}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.Equality_24x24
    End Get
  End Property
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Init code typed on the canvas is passed to input index 1, the B operand.
  ''' </summary>
  Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
    Me.AssignInitCodeToInputParameter(1, code)
  End Sub
#End Region

#Region "Protected Methods"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    pManager.AddNumberParameter("第一个数值", "A", "要比较的数值", GH_ParamAccess.item)
    pManager.AddNumberParameter("第二个数值", "B", "要被比较的数值", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddBooleanParameter("相等", "=", "True为A=B", GH_ParamAccess.item)
    pManager.AddBooleanParameter("不等", "≠", "True为A≠B", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim A As Double, B As Double
    ' If either input has no data, the method returns without setting any output.
    If Not DA.GetData(0, A) OrElse Not DA.GetData(1, B) Then Return

    '' Compare the numbers.
    Dim comp As NumberComparison = InfinityComparer.Compare(A, B)

    '' Check for equality. When one of the numbers is NaN, this returns false.
    If comp = NumberComparison.NotComparable Then
      ' Compare returns NotComparable when A or B is NaN, so A = NaN and B = 1 gives False on both
      ' outputs rather than True for "not equal".
      DA.SetData(0, False)
      DA.SetData(1, False)
    Else
      ' Infinities of the same sign are classified as equal by Compare, so A = B = +∞ yields True
      ' on the first output and False on the second.
      DA.SetData(0, comp = NumberComparison.AEqualToB)
      DA.SetData(1, comp <> NumberComparison.AEqualToB)
    End If
  End Sub
#End Region

End Class
End Namespace
