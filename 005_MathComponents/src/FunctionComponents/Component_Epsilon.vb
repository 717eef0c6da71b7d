Imports Grasshopper.Kernel


Namespace FunctionComponents

    ''' <summary> Returns the smallest Double-precision floating point constant. </summary>
    Public Class Component_Epsilon : Inherits Component_AbstractFunction : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("能量子", "Eps", "返回双精度浮点能量子ε(Epsilon)的系数。", "数学", "实用")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to the factor input.
            Me.AssignInitCodeToInputParameter(0, code)
        End Sub


        ''' <summary> Registers and pre-fills all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            ' The default of 1 outputs Double.Epsilon itself.
            pManager.AddNumberParameter("系数", "N", "要乘以ε的系数", GH_ParamAccess.item, 1)
        End Sub


        ''' <summary> Performs the actual operation, taking a single number and returning a number. </summary>
        ''' <param name="x"> Input parameter for the operation. </param>
        ''' <returns> Number resulting from operation. </returns>
        Protected Overrides Function PerformOperation(x As Double) As Double

            ' Double.Epsilon is the smallest positive subnormal double, about 4.94e-324, not the
            ' 2.2e-16 rounding gap of 1.0. Factors below 1 in magnitude round to 0 or to Epsilon:
            ' x = 0.4 gives 0, and x = 2 gives about 9.88e-324.
            x *= Double.Epsilon

            ' The product is never larger in magnitude than x, so these branches fire only for an
            ' infinite input.
            If (Double.IsPositiveInfinity(x)) Then

                Return Double.MaxValue
            ElseIf (Double.IsNegativeInfinity(x)) Then

                Return Double.MinValue
            End If

            Return x
        End Function


        ''' <summary> Gets the exposure of the Component_Epsilon in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure

            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_Epsilon. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.Epsilon_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_Epsilon. </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{DEADF87D-99A6-4980-90C3-F98350AA6F0F}")
            End Get
        End Property


#End Region

    End Class


End Namespace
