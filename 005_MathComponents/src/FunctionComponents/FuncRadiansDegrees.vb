' Two plain converters between radians and degrees. Each registers one number in and one number
' out, converts each item with RhinoMath, and writes nothing when input 0 supplies no data. Both
' pass initialisation text to their first input through IGH_InitCodeAware.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino

Namespace FunctionComponents
Public Class FuncToDegrees
Inherits GH_Component
	Implements IGH_InitCodeAware

	Public Sub New()
		MyBase.New("度", "Deg", "将指定角由弧度转换为度", "数学", "三角学")
	End Sub

	''' <summary>
	''' Forwards the init code to input 0, the radians input and the only input this component has.
	''' </summary>
	Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
		MyBase.AssignInitCodeToInputParameter(0, code)
	End Sub

	Protected Overrides ReadOnly Property Icon As Bitmap
		Get
			Return My.Resources.RadiansToDegrees_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid As Guid
		Get
			Return New Guid("{0D77C51E-584F-44e8-AED2-C2DDF4803888}")
		End Get
	End Property

	''' <summary>
	''' Tertiary exposure places both converters in the third toolbar section.
	''' </summary>
	Public Overrides ReadOnly Property Exposure As GH_Exposure
		Get
			Return GH_Exposure.tertiary
		End Get
	End Property

	Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
		pManager.AddNumberParameter("弧度", "R", "角(弧度)", Grasshopper.Kernel.GH_ParamAccess.item)
	End Sub

	Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
		pManager.AddNumberParameter("度", "D", "角(度)", Grasshopper.Kernel.GH_ParamAccess.item)
	End Sub

	Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
		Dim radians As Double
		If DA.GetData(0, radians) Then
			' RhinoMath.ToDegrees scales by 180/π, so π gives 180.
			DA.SetData(0, RhinoMath.ToDegrees(radians))
		End If
	End Sub
End Class

Public Class FuncToRadians
Inherits GH_Component
	Implements IGH_InitCodeAware

	Public Sub New()
		MyBase.New("弧度", "Rad", "将指定角由度转换为弧度", "数学", "三角学")
	End Sub

	Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
		' Forwards the init code to input 0, the degrees input.
		MyBase.AssignInitCodeToInputParameter(0, code)
	End Sub

	Protected Overrides ReadOnly Property Icon As Bitmap
		Get
			Return My.Resources.DegreesToRadians_24x24
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid As Guid
		Get
			Return New Guid("{A4CD2751-414D-42ec-8916-476EBF62D7FE}")
		End Get
	End Property

	Public Overrides ReadOnly Property Exposure As GH_Exposure
		Get
			Return GH_Exposure.tertiary
		End Get
	End Property

	Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
		pManager.AddNumberParameter("度", "D", "角(度)", Grasshopper.Kernel.GH_ParamAccess.item)
	End Sub

	Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
		pManager.AddNumberParameter("弧度", "R", "角(弧度)", Grasshopper.Kernel.GH_ParamAccess.item)
	End Sub

	Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
		Dim degrees As Double
		If DA.GetData(0, degrees) Then
			' 90 degrees becomes π/2, about 1.5708.
			DA.SetData(0, RhinoMath.ToRadians(degrees))
		End If
	End Sub
End Class
End Namespace
