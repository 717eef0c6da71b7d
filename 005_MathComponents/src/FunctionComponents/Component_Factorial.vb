Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace FunctionComponents

    ''' <summary> Finds the factorial of an integer, as an integer or, when too large, as a number. </summary>
    Public Class Component_Factorial : Inherits GH_Component : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("阶乘", "Fac", "返回整数的阶乘。", "数学", "运算符")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to input 0, the integer N.
            Me.AssignInitCodeToInputParameter(0, code)
        End Sub


        ''' <summary> Registers all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            pManager.AddIntegerParameter("数值", "N", "输入整数", GH_ParamAccess.item)

        End Sub


        ''' <summary> Registers all the output parameters for this component. </summary>
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            ' Generic output because the result is a GH_Integer for small N and a GH_Number for
            ' larger ones.
            pManager.AddGenericParameter("阶乘", "F", "{N}的阶乘", GH_ParamAccess.item)

        End Sub


        ''' <summary> This is the method that actually does the work. </summary>
        ''' <param name="DA"> The DA object is used to retrieve from inputs and store in outputs. </param>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim argSize As Integer = 0

            ' A failed read or a negative N leaves the output empty and adds no message.
            If (DA.GetData(0, argSize) AndAlso argSize >= 0) Then

                If (argSize = 0) Then

                    ' 0! is answered here because Int32Factorial returns 0 for an argument of 0.
                    DA.SetData(0, 1)
                    Return
                End If

                Try

                    ' Int32 holds up to 12! (479001600). From 13! the multiplication throws, and
                    ' the empty Catch passes control to the Double attempt.
                    Dim intResult As Integer = Me.Int32Factorial(argSize)
                    DA.SetData(0, New GH_Integer(intResult))
                    Return

                Catch ex As Exception

                End Try

                Try

                    ' Reached only after the Int32 attempt threw, so N is 13 or more here.
                    Dim dblResult As Double = Me.DoubleFactorial(argSize)
                    If (Not Double.IsInfinity(dblResult)) Then
                        DA.SetData(0, New GH_Number(dblResult))
                        Return
                    End If

                Catch ex As Exception

                End Try

                ' Reached only when both attempts failed.
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("因子太大导致无法被计算({0}!)", argSize))
            End If
        End Sub


        ''' <summary> Computes the factorial as a 32-bit integer; throws on overflow. </summary>
        ''' <param name="F"> Integer to take the factorial of. </param>
        ''' <returns> Factorial of F. </returns>
        Private Function Int32Factorial(F As Integer) As Integer

            ' F is ByVal and doubles as the accumulator, so the caller's value is not changed. For
            ' F <= 0 the second loop multiplies up to -1, so -3 gives -6 and 0 gives 0.
            If (F > 0) Then

                For i As Integer = F - 1 To 1 Step -1

                    F *= i
                Next
            Else

                For i As Integer = F + 1 To -1

                    F *= i
                Next
            End If

            Return F
        End Function


        ''' <summary> Computes the factorial as a double-precision number. </summary>
        ''' <param name="F"> Integer to take the factorial of. </param>
        ''' <returns> Factorial of F. </returns>
        Private Function DoubleFactorial(F As Integer) As Double

            ' Starting the accumulator as a Double keeps every product in floating point, so 170!
            ' (about 7.26e306) still fits.
            Dim result As Double = F

            If (F > 0) Then

                For i As Integer = F - 1 To 1 Step -1

                    result *= i
                Next
            Else

                For i As Integer = F + 1 To -1

                    result *= i
                Next
            End If

            Return result
        End Function


        ''' <summary> Gets the exposure of the Component_Factorial in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure

            Get
                ' Secondary with obscure places it in a later ribbon section.
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_Factorial. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.Factorial_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_Factorial. </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{A0A38131-C5FC-4984-B05D-34CF57F0C018}")
            End Get
        End Property


#End Region


    End Class


End Namespace
