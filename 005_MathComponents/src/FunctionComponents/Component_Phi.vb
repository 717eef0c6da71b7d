Imports Grasshopper.Kernel


Namespace FunctionComponents


    ''' <summary> Returns the universal golden ratio (Phi) constant. </summary>
    Public Class Component_Phi : Inherits Component_AbstractFunction : Implements Grasshopper.Kernel.IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("黄金比例", "Phi", "返回黄金比例φ(Phi)的一个系数。", "数学", "实用")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to the factor input.
            Me.AssignInitCodeToInputParameter(0, code)
        End Sub


        ''' <summary> Registers and pre-fills all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            ' The default of 1 makes an unconnected component output phi itself, about 1.618034.
            pManager.AddNumberParameter("系数", "N", "要乘以φ的系数", GH_ParamAccess.item, 1)
        End Sub


        ''' <summary> Performs the actual operation, taking a single number and returning a number. </summary>
        ''' <param name="x"> Input parameter for the operation. </param>
        ''' <returns> Number resulting from operation. </returns>
        Protected Overrides Function PerformOperation(x As Double) As Double

            Dim result As Double = 0
            Dim finalResult As Double = Double.NaN

            ' This evaluates left to right as (x*0.5)*(1+√5), so x = 2 gives 1*3.236068 =
            ' 3.236068. Halving first keeps x = 1e308 finite, at about 1.618e308.
            result = (x * 0.5 * (1 + Math.Sqrt(5)))

            ' Overflow is clamped to ±Double.MaxValue. For example, x = 1.5e308 reaches infinity
            ' and returns MaxValue. NaN passes through unchanged.
            If (Double.IsPositiveInfinity(result)) Then

                finalResult = Double.MaxValue
            ElseIf (Double.IsNegativeInfinity(result)) Then

                finalResult = Double.MinValue
            Else

                finalResult = result
            End If

            Return finalResult
        End Function


        ''' <summary> Gets the exposure of the Component_PhiConstant in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure

            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_PhiConstant. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.PhiConstant_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_PhiConstant. </summary>
        Public Overrides ReadOnly Property ComponentGuid As System.Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{CB22D3ED-93D8-4629-BDF2-C0C7C25AFD2C}")
            End Get
        End Property


#End Region


    End Class


End Namespace
