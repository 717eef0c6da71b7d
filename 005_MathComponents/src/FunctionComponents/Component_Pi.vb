Imports Grasshopper.Kernel


Namespace FunctionComponents


    ''' <summary> Returns the universal PI constant (radians: 180 degrees).</summary>
    Public Class Component_Pi : Inherits Component_AbstractFunction : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("π", "π", "返回π(Pi)的一个系数。", "数学", "实用")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to the factor input.
            Me.AssignInitCodeToInputParameter(0, code)
        End Sub


        ''' <summary> Registers and pre-fills all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            ' The default of 1 makes an unconnected component output pi itself.
            pManager.AddNumberParameter("系数", "N", "要乘以π的系数", GH_ParamAccess.item, 1)
        End Sub


        ''' <summary> Performs the actual operation, taking a single number and returning a number. </summary>
        ''' <param name="x"> Input parameter for the operation. </param>
        ''' <returns> Number resulting from operation. </returns>
        Protected Overrides Function PerformOperation(x As Double) As Double

            Dim result As Double = 0
            Dim finalResult As Double = Double.NaN

            result = (x * Math.PI)

            ' Overflow is clamped to the largest finite double. For example, x = 1e308 gives about
            ' 3.14e308, which is beyond Double.MaxValue (about 1.8e308). NaN input is not clamped
            ' and passes through unchanged.
            If (Double.IsPositiveInfinity(result)) Then

                finalResult = Double.MaxValue
            ElseIf (Double.IsNegativeInfinity(result)) Then

                finalResult = Double.MinValue
            Else

                finalResult = result
            End If

            Return finalResult
        End Function


        ''' <summary> Gets the exposure of the Component_PiConstant in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure

            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_PiConstant. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.PiConstant_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_PiConstant. </summary>
        Public Overrides ReadOnly Property ComponentGuid As System.Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{0D2CCFB3-9D41-4759-9452-DA6A522C3EAA}")
            End Get
        End Property


#End Region


    End Class


End Namespace
