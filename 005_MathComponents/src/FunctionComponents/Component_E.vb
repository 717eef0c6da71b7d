Imports Grasshopper.Kernel


Namespace FunctionComponents


    ''' <summary> Returns the Euler constant (e). </summary>
    Public Class Component_E : Inherits Component_AbstractFunction : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("自然常数", "E", "返回自然常数(e)的一个系数。", "数学", "实用")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to the factor input.
            Me.AssignInitCodeToInputParameter(0, code)
        End Sub


        ''' <summary> Registers and pre-fills all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            ' The default of 1 makes an unconnected component output e itself, about 2.718282.
            pManager.AddNumberParameter("系数", "N", "要乘以e的系数", GH_ParamAccess.item, 1)
        End Sub


        ''' <summary> Performs the actual operation, taking a single number and returning a number. </summary>
        ''' <param name="x"> Input parameter for the operation. </param>
        ''' <returns> Number resulting from operation. </returns>
        Protected Overrides Function PerformOperation(x As Double) As Double

            ' x is ByVal, so reusing it as the result does not affect the caller.
            x *= Math.E

            ' Overflow is clamped to ±Double.MaxValue. For example, x = 1e308 gives about 2.72e308
            ' and returns MaxValue. NaN passes through unchanged.
            If (Double.IsPositiveInfinity(x)) Then

                Return Double.MaxValue
            ElseIf (Double.IsNegativeInfinity(x)) Then

                Return Double.MinValue
            End If

            Return x
        End Function


        ''' <summary> Gets the exposure of the Component_E in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure

            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_E. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.eConstant_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_E. </summary>
        Public Overrides ReadOnly Property ComponentGuid As System.Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{B6CAC37C-21B9-46c6-BD0D-17FF67796578}")
            End Get
        End Property


#End Region


    End Class


End Namespace
