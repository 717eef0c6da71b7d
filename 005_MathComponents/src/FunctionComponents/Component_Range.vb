Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace FunctionComponents


    ''' <summary> Creates a range of numbers.  </summary>
    Public Class Component_Range : Inherits GH_Component : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("范围", "范围", "创建一个数值范围", "集合", "序列")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to input 1, the step count, not to the
            ' interval.
            Me.AssignInitCodeToInputParameter(1, code)
        End Sub


        ''' <summary> Registers all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            pManager.AddIntervalParameter("区间", "D", "数字范围的区间", GH_ParamAccess.item, New Interval(0.0, 1.0))
            ' N counts divisions, so the default of 10 produces 11 values.
            pManager.AddIntegerParameter("步骤", "N", "步骤数", GH_ParamAccess.item, 10)
        End Sub


        ''' <summary> Registers all the output parameters for this component. </summary>
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            pManager.AddNumberParameter("范围", "R", "数值范围", GH_ParamAccess.list)
        End Sub


        ''' <summary> This is the method that actually does the work. </summary>
        ''' <param name="DA"> The DA object is used to retrieve from inputs and store in outputs. </param>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim domain As Interval = Nothing
            ' Nothing on an Integer is 0, which the steps > 0 test below rejects.
            Dim steps As Integer = Nothing

            ' An invalid interval or N <= 0 leaves the output empty with no message. Requiring
            ' steps > 0 also keeps the division below from dividing by zero.
            If (DA.GetData(0, domain) AndAlso DA.GetData(1, steps) AndAlso domain.IsValid AndAlso (steps > 0)) Then

                Dim values As List(Of GH_Number) = New List(Of GH_Number)

                ' The loop is inclusive, giving N+1 values with both interval ends. For example,
                ' domain 0 to 1 with N = 10 gives 0, 0.1, …, 1.0.
                For i As Integer = 0 To steps

                    Dim t As Double = CDbl(i) / CDbl(steps)
                    ' ParameterAt maps t in [0, 1] linearly from T0 to T1, so a decreasing
                    ' interval yields descending values.
                    Dim number As Double = domain.ParameterAt(t)

                    values.Add(New GH_Number(number))
                Next

                DA.SetDataList(0, values)
            End If
        End Sub


        ''' <summary> Gets the exposure of the Component_Range in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure

            Get
                Return GH_Exposure.secondary
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_Range. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.Range_24x24
            End Get
        End Property


        ''' <summary> Gets the unique ID for this Component_Range. </summary>
        Public Overrides ReadOnly Property ComponentGuid As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{9445CA40-CC73-4861-A455-146308676855}")
            End Get
        End Property


        ''' <summary> Gets the help user for this Component_Range. </summary>
        Protected Overrides ReadOnly Property HelpDescription() As String

            Get
                Return Me.Description + "这些数值在数字区间中被等大隔开。若需在极值之间创建数值,请使用此电池。若需控制连续数值之间的间隔,则应使用[系列]电池。"
            End Get
        End Property

#End Region


    End Class


End Namespace
