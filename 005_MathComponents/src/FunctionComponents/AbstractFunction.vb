' Defines a family of one-number-in, one-number-out components. A shared base reads the number,
' hands it to a per-class PerformOperation and writes the result back. Each subclass supplies only
' its constructor text, the operation, an icon and a fixed identifier. Parameter registration,
' solving and the hidden exposure all come from the base. Grasshopper registers the parameters
' before calling SolveInstance, so index 0 there always means the single input and the single
' output. A NaN result leaves the output empty, while infinities are passed through unchanged.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace FunctionComponents
Public MustInherit Class Component_AbstractFunction
	Inherits GH_Component

	''' <summary>
	''' Forwards name, abbreviation, description, category and subcategory unchanged to
	''' GH_Component; each subclass calls it with fixed text.
	''' </summary>
	Public Sub New(ByVal iName As String, ByVal iAbbreviation As String, ByVal iDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
		MyBase.New(iName, iAbbreviation, iDescription, sCategory, sSubCategory)
	End Sub

	''' <summary>
	''' Maps one input value to one result. Returning Double.NaN tells SolveInstance to write
	''' nothing, but positive or negative infinity is still written out.
	''' </summary>
	Protected MustOverride Function PerformOperation(ByVal x As Double) As Double
	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
		' Item access makes SolveInstance run once per number, so PerformOperation only ever sees
		' a single scalar.
		pManager.AddNumberParameter("输入", "x", "输入的值", GH_ParamAccess.item)
	End Sub
	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)

		pManager.AddNumberParameter("Output", "y", "输出的值", GH_ParamAccess.item)
	End Sub
	''' <summary>
	''' Nothing is written when GetData fails, when the GH_Number is invalid, or when the result is
	''' NaN. For example, Ln of -1 gives NaN and yields no value, whereas Ln of 0 gives negative
	''' infinity, which is written.
	''' </summary>
	Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
		Dim x As GH_Number = Nothing
		If DA.GetData(0, x) Then
			If x.IsValid Then
				Dim y As Double = PerformOperation(x.Value)
				If Not Double.IsNaN(y) Then _
					DA.SetData(0, New GH_Number(y))
			End If
		End If
	End Sub
	''' <summary>
	''' Every subclass inherits the hidden exposure, which keeps these components off the toolbar;
	''' the trigonometric subclasses override it with the same value.
	''' </summary>
	Public Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property
	Protected Overrides MustOverride ReadOnly Property Icon() As Drawing.Bitmap
	''' <summary>
	''' Each subclass must return a fixed GUID; Grasshopper matches saved components by it, so
	''' changing one breaks reopening files that contain that component.
	''' </summary>
	Public MustOverride Overrides ReadOnly Property ComponentGuid() As Guid
End Class

Public Class Component_Log_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("对数", "Log", "Compute the Base-10 logarithm of a number.", "Scalar", "多项式")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' Log10 of 1000 gives 3; 0 gives negative infinity, which is output, and negative inputs
		' give NaN, which leaves the output empty.
		Return Math.Log10(x)
	End Function

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.Logarithm_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{D0787F37-D976-48c9-A4B0-29D6C4059CF3}")
		End Get
	End Property
End Class

Public Class Component_Ln_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("自然对数", "Ln", "Compute the natural logarithm of a number.", "Scalar", "多项式")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		Return Math.Log(x)
	End Function

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.NaturalLogarithm_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{8B62751F-6FB4-4d03-A238-11AD6DB7483E}")
		End Get
	End Property
End Class

Public Class Component_EPower_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("E的幂", "Eº", "Raise e to the power of N.", "Scalar", "多项式")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' For x = 1 this gives about 2.71828; x = 710 overflows to positive infinity, which is
		' still output because only NaN is filtered.
		Return Math.E ^ x
	End Function

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.ePower_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{5F212B16-82A0-4699-BE4C-11529A9810AE}")
		End Get
	End Property
End Class

Public Class Component_2Power_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("2的幂", "2º", "计算2的N次方。", "Scalar", "多项式")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' 2 ^ 10 gives 1024 and 2 ^ -1 gives 0.5.
		Return 2 ^ x
	End Function

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.TwoPower_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{A8BC9C24-1BCE-4b92-B7BA-ABCED2457C22}")
		End Get
	End Property
End Class

Public Class Component_10Power_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("10的幂", "10º", "计算10的N次方。", "Scalar", "多项式")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		Return 10 ^ x
	End Function

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.PowerOfTen_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{ED766861-662D-4462-90F6-29F87F8529CF}")
		End Get
	End Property
End Class

Public Class Component_Sin_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("正弦", "Sin", "Compute the sine of an angle.", "Scalar", "三角学")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		Return Math.Sin(x)
	End Function

	''' <summary>
	''' Repeats the base's hidden exposure, so the result is the same as inheriting it.
	''' </summary>
	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.Sine_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{ECEE923B-1B93-4cf2-ACD6-680835503437}")
		End Get
	End Property
End Class

Public Class Component_Cos_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("余弦", "Cos", "Compute the cosine of an angle.", "Scalar", "三角学")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		Return Math.Cos(x)
	End Function

	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.Cosine_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{12278A4B-C131-4735-A3EE-BCB783083856}")
		End Get
	End Property
End Class

Public Class Component_Tan_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("正切", "Tan", "Compute the tangent of an angle.", "Scalar", "三角学")
	End Sub
	''' <summary>
	''' Infinite tangents are replaced by the largest finite doubles of matching sign so that a
	''' value is still output. Any exception maps to NaN, which SolveInstance turns into an empty
	''' output.
	''' </summary>
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		Dim result As Double = 0.0
		Try
			result = Math.Tan(x)
			If Double.IsPositiveInfinity(result) Then Return [Double].MaxValue
			If Double.IsNegativeInfinity(result) Then Return [Double].MinValue
			Return result
		Catch ex As Exception
			Return [Double].NaN
		End Try
	End Function

	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.Tangent_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{002B2FEB-5D1B-41ea-913F-9F203C615792}")
		End Get
	End Property
End Class

Public Class Component_Sinc_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("Sinc", "Sinc", "Compute the sinc (Sinus Cardinalis) of an angle.", "Scalar", "三角学")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' Inputs with magnitude below 1e-32 return the limit value 1 instead of evaluating 0/0;
		' otherwise the result is sin(x)/x, so x = π/2 gives about 0.6366.
		If Math.Abs(x) < 1.0E-32 Then Return 1.0
		Return Math.Sin(x) / x
	End Function

	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.Sinc_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{DA4BE42B-BA75-4249-A685-69CE78B6EE44}")
		End Get
	End Property
End Class

Public Class Component_ASin_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("反正弦", "ASin", "Compute the angle whose sine is the specified number.", "Scalar", "三角学")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' Inputs outside [-1, 1] by less than 0.001 are clamped to the nearer end, so 1.0005 gives
		' π/2. An input of 1.002 reaches Math.Asin, gives NaN and leaves the output empty.
		If (x < -1.0) AndAlso (Math.Abs(-1.0 - x) < 0.001) Then Return Math.Asin(-1.0)
		If (x > 1.0) AndAlso (Math.Abs(x - 1.0) < 0.001) Then Return Math.Asin(1.0)
		Return Math.Asin(x)
	End Function

	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.ArcSine_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{22BBA82D-32E8-448c-A59C-F054C8843EE3}")
		End Get
	End Property
End Class

Public Class Component_ACos_OBSOLETE
Inherits Component_AbstractFunction

	Public Sub New()
		MyBase.New("反余弦", "ACos", "Compute the angle whose cosine is the specified number.", "Scalar", "三角学")
	End Sub
	Protected Overrides Function PerformOperation(ByVal x As Double) As Double
		' Uses the same 0.001 tolerance as ASin: -1.0008 is treated as -1 and gives π, while
		' inputs further outside give NaN and no output.
		If (x < -1.0) AndAlso (Math.Abs(-1.0 - x) < 0.001) Then Return Math.Acos(-1.0)
		If (x > 1.0) AndAlso (Math.Abs(x - 1.0) < 0.001) Then Return Math.Acos(1.0)
		Return Math.Acos(x)
	End Function

	Public Overloads Overrides ReadOnly Property Exposure() As GH_Exposure
		Get
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides ReadOnly Property Icon() As Bitmap
		Get
			Return My.Resources.ArcCosine_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			Return New Guid("{CFC280BB-332A-4828-BB4E-ACA6D88859AA}")
		End Get
	End Property
End Class
End Namespace
