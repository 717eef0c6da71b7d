' Defines a base Grasshopper component that reads two numbers, A and B. When both arrive and are
' valid, it passes them to an abstract PerformOperation and writes the single result to output R.
' Each derived class supplies only the arithmetic, an icon and a fixed ComponentGuid, and a few
' also replace the input parameters. Every derived class here reports hidden exposure, so it stays
' off the toolbar while its GUID still identifies it in saved definitions. The base also accepts
' init code, which it routes to the second input.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace OperatorComponents
''' <summary>
''' Template for binary scalar operators: SolveInstance does all the data reading and writing, so a
''' subclass only has to turn two Doubles into one Double.
''' </summary>
Public MustInherit Class Component_AbstractOperator
    Inherits GH_Component
    Implements IGH_InitCodeAware

#Region " Component "
    ''' <summary>
    ''' All five strings go unchanged to GH_Component; subclasses pass their own name, nickname,
    ''' description, category and subcategory here.
    ''' </summary>
    Public Sub New(iName As String, iAbbreviation As String, _
                   iDescription As String, sCategory As String, _
                   sSubCategory As String)
        MyBase.New(iName, iAbbreviation, _
                   iDescription, sCategory, _
                   sSubCategory)
    End Sub
    Protected MustOverride Overrides ReadOnly Property Icon() As Drawing.Bitmap
    Public MustOverride Overrides ReadOnly Property ComponentGuid() As Guid

    ''' <summary>
    ''' Sends any init code to input index 1, the second number B, and leaves input A untouched.
    ''' </summary>
    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub


    ''' <summary>
    ''' Input order matters: SolveInstance reads index 0 as A and index 1 as B, and SetInitCode
    ''' targets index 1. Subclasses that override this must keep two inputs in that order.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("First number", "A", "First number", GH_ParamAccess.item)
        pManager.AddNumberParameter("Second number", "B", "Second number", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("结果", "R", "结果", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' If either input has no data or holds an invalid number, nothing is written, so R stays empty
    ''' for that iteration instead of showing a default value.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim tmA As GH_Number = Nothing
        Dim tmB As GH_Number = Nothing

        ' AndAlso short-circuits, so IsValid is never called on an input whose GetData failed and
        ' left it as Nothing.
        If DA.GetData(0, tmA) AndAlso _
           DA.GetData(1, tmB) AndAlso _
           tmA.IsValid AndAlso _
           tmB.IsValid Then
            Dim extr As Double = PerformOperation(tmA.Value, tmB.Value)
            DA.SetData(0, New GH_Number(extr))
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Receives two plain Doubles that have already been checked for validity, and returns the
    ''' value written to R. Subclasses decide how to treat edge cases such as zero divisors.
    ''' </summary>
    Protected MustOverride Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double


End Class

Public Class Component_Summation_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("加法", "Add", _
                   "Add two numbers.", _
                   "Scalar", "运算符")
    End Sub
    ''' <summary>
    ''' Plain Double addition, so overflow gives infinity rather than an exception.
    ''' </summary>
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        Return A + B
    End Function
    ''' <summary>
    ''' Hidden exposure, used by every class in this file, keeps the component out of the toolbar.
    ''' The fixed GUID below is what links saved documents to this class, so it must not change.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Addition_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{CAE37D1C-8146-4e0b-9CF1-14CB3E337B94}")
        End Get
    End Property
End Class
Public Class Component_Subtraction_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("减法", "Minus", _
                   "Subtract two numbers.", _
                   "Scalar", "运算符")
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        Return A - B
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Subtraction_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{F4A20A34-97E6-4ff5-9B26-7F7ED7A1E333}")
        End Get
    End Property
End Class
Public Class Component_Multiplication_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("乘法", "Mult", _
                   "Multiply two numbers.", _
                   "Scalar", "运算符")
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        Return A * B
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Multiplication_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{3E6383E9-AF39-427b-801A-19CA916160FA}")
        End Get
    End Property
End Class
Public Class Component_Division_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("除法", "Div", _
                   "Divide two numbers.", _
                   "Scalar", "运算符")
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        ' Division by zero is mapped to finite values instead of infinity or NaN: 0/0 gives 0, 5/0
        ' gives Double.MaxValue, and -5/0 gives Double.MinValue, the most negative finite Double.
        If A = 0 And B = 0 Then Return 0.0
        If A < 0 And B = 0 Then Return Double.MinValue
        If A > 0 And B = 0 Then Return Double.MaxValue

        ' Reached when B is nonzero, or when B is zero and A is NaN (every comparison above is
        ' then False), in which case the result is NaN.
        Return A / B
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Division_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{EC875825-61E4-4c1c-A343-0E0CEE0B321B}")
        End Get
    End Property
End Class
Public Class Component_Max_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("最大值", "Max", _
                   "Find the larger of two numbers.", _
                   "Scalar", "实用")
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        ' Math.Max on Doubles returns NaN if either argument is NaN, so a NaN input is passed
        ' straight through.
        Return Math.Max(A, B)
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Maximum_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{E9B807A3-DD48-4c2c-BADA-E4F8E0EDBBDB}")
        End Get
    End Property
End Class
Public Class Component_Min_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("最小值", "Min", _
                   "Find the lower of two numbers", _
                   "Scalar", "实用")
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        Return Math.Min(A, B)
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Minimum_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{532B722D-9368-42ee-B99D-64A4732EE99A}")
        End Get
    End Property
End Class
Public Class Component_Modulus_OBSOLETE : Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("取模", "Mod", _
                   "Divide two numbers and return only the remainder.", _
                   "Scalar", "运算符")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    ''' <summary>
    ''' Swaps the two number inputs for integer parameters. The base SolveInstance still fetches
    ''' them into GH_Number values, so PerformOperation receives them as Doubles.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddIntegerParameter("Base number", "A", _
                                     "The base number", _
                                     GH_ParamAccess.item)
        pManager.AddIntegerParameter("取模", "B", _
                                     "The modulus", _
                                     GH_ParamAccess.item)
    End Sub

    Protected Overrides Function PerformOperation(A As System.Double, B As System.Double) As System.Double
        ' Convert.ToInt32 rounds halves to even before Mod, so 7.5 becomes 8 and 6.5 becomes 6,
        ' and 8 Mod 3 gives 2. The sign of the result follows A, so -7 Mod 3 gives -1.
        Return Convert.ToInt32(A) Mod Convert.ToInt32(B)
    End Function

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{481E1F0D-A945-4662-809D-F49D1A8F40BD}")
        End Get
    End Property
End Class
''' <summary>
''' Second remainder variant, which keeps number inputs and takes the remainder directly on Doubles.
''' </summary>
Public Class Component_Modulus_OBSOLETE_AS_WELL : Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("取模", "Mod", _
                   "Divide two numbers and return only the remainder.", _
                   "Scalar", "运算符")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("Base number", "A", _
                                     "The base number", _
                                     GH_ParamAccess.item)
        pManager.AddNumberParameter("取模", "B", _
                                     "The modulus", _
                                     GH_ParamAccess.item)
    End Sub

    Protected Overrides Function PerformOperation(A As System.Double, B As System.Double) As System.Double
        ' Floating-point Mod keeps fractions and takes its sign from A: 7.5 Mod 2 gives 1.5 and
        ' -7.5 Mod 2 gives -1.5. With B = 0 the Double result is NaN.
        Return A Mod B
    End Function

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.Modulus_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{9EBCCBB4-F3E3-4ee1-AF31-2F301F2516F0}")
        End Get
    End Property
End Class
Public Class Component_Power_OBSOLETE
    Inherits Component_AbstractOperator
    Public Sub New()
        MyBase.New("幂", "Pow", _
                   "Raise a number to a power.", _
                   "Scalar", "多项式")
    End Sub

    ''' <summary>
    ''' Only relabels the inputs as base and exponent; the order is unchanged, so index 0 is still
    ''' the base.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("Base number", "A", _
                                     "The base number to raise to a power", _
                                     GH_ParamAccess.item)
        pManager.AddNumberParameter("Exponent", "B", _
                                     "The exponent of the operation", _
                                     GH_ParamAccess.item)
    End Sub
    Protected Overrides Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double
        ' VB ^ on Doubles: 2 ^ 3 gives 8 and 4 ^ 0.5 gives 2, while a negative base with a
        ' fractional exponent, such as -8 ^ (1/3), gives NaN.
        Return A ^ B
    End Function
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Power_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{96C8C5F2-5F8E-4bb3-B19F-EB61D9CEFA46}")
        End Get
    End Property
End Class

End Namespace
