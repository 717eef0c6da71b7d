Imports Grasshopper.Kernel


Namespace FunctionComponents

    ''' <summary> Cast the arguments to a signed integer (32-bit) and finds the args factorial.  </summary>
    Public Class Component_Factorial_OBSOLETE : Inherits GH_Component

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            ' Retired: the ribbon hides it (see Exposure), but the GUID still lets documents that
            ' use it load. The output is a single integer parameter, and overflow ends in an error
            ' with no value.
            MyBase.New("阶乘", "Fac", "返回整数的阶乘。", "数学", "运算符")
        End Sub


        ''' <summary> Registers all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            pManager.AddIntegerParameter("数值", "N", "输入整数", GH_ParamAccess.item)

        End Sub


        ''' <summary> Registers all the output parameters for this component. </summary>
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            pManager.AddIntegerParameter("阶乘", "F", "{N}的阶乘", GH_ParamAccess.item)

        End Sub


        ''' <summary> This is the method that actually does the work. </summary>
        ''' <param name="DA"> The DA object is used to retrieve from inputs and store in outputs. </param>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            ' Used only when GetData succeeds, so the -1 start value never reaches the output.
            Dim argSize As Integer = -1

            If (DA.GetData(0, argSize)) Then

                ' A negative N produces no output and no runtime message.
                If (argSize >= 0) Then

                    If (argSize = 0) Then

                        ' 0! is answered here because the loop below starts from N and would leave
                        ' 0.
                        DA.SetData(0, 1)
                        Return
                    End If

                    ' An Integer holds up to 12! (479001600). 13! exceeds Integer, and with
                    ' VB's default overflow checking the multiplication throws, which the Catch
                    ' reports.
                    Dim result As Integer = argSize

                    Try

                        If (result > 0) Then

                            ' For N = 4 this gives 4*3*2*1 = 24.
                            For i As Integer = result - 1 To 1 Step -1

                                result *= i
                            Next
                        Else

                            For i As Integer = result + 1 To -1

                                result *= i
                            Next
                        End If

                    Catch ex As Exception

                        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Factorial resulted in mathematical overflow ({0}!)", argSize))
                        Return
                    End Try

                    DA.SetData(0, result)
                End If
            End If
        End Sub


        ''' <summary> Gets the exposure of the Component_Factorial in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure

            Get
                ' Hidden keeps it out of the ribbon while documents already using it can still
                ' load.
                Return GH_Exposure.hidden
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
                Return New Guid("{80DA90E3-3EA9-4cfe-B7CC-2B6019F850E3}")
            End Get
        End Property


#End Region


    End Class


End Namespace
