Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace FunctionComponents


    ''' <summary> Creates a Fibonacci series. </summary>
    Public Class Component_Fibonacci : Inherits GH_Component : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("斐波那契", "Fib", "创建一个斐波那契序列", "集合", "序列")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to input 2, the count.
            Me.AssignInitCodeToInputParameter(2, code)
        End Sub


        ''' <summary> Registers all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            pManager.AddNumberParameter("种子A", "A", "此序列的第一个种子数值", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("种子B", "B", "此序列的第二个种子数值", GH_ParamAccess.item, 1.0)
            pManager.AddIntegerParameter("数值", "N", "此序列中值的数值", GH_ParamAccess.item, 10)
        End Sub


        ''' <summary> Registers all the output parameters for this component. </summary>
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            pManager.AddNumberParameter("系列", "S", "斐波那契序列中的前N个数", GH_ParamAccess.list)
        End Sub


        ''' <summary> This is the method that actually does the work. </summary>
        ''' <param name="DA"> The DA object is used to retrieve from inputs and store in outputs. </param>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim seed0 As Double = Nothing
            Dim seed1 As Double = Nothing

            Dim count As Integer = Nothing

            If (DA.GetData(0, seed0) AndAlso DA.GetData(1, seed1) AndAlso DA.GetData(2, count)) Then

                ' A negative count warns and outputs nothing.
                If (count < 0) Then

                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "序列不能有负数长度。")
                    Return
                End If

                ' A count of zero leaves the output empty, without the seeds.
                If (count = 0) Then

                    Return
                End If

                Dim field0 As Double = seed0
                Dim field1 As Double = seed1
                Dim list As New List(Of GH_Number)

                ' The seeds are emitted before the loop (the second only when N > 1), so count N
                ' yields N values. For example, A = 0, B = 1, N = 10 gives 0, 1, 1, 2, 3, 5, 8, 13,
                ' 21, 34.
                list.Add(New GH_Number(field0))
                If (count > 1) Then list.Add(New GH_Number(field1))

                For iter As Integer = 3 To count

                    ' This step needs no temporary: field1 becomes a+b, and then field0 = (a+b)−a
                    ' recovers the old b. The two lines must stay in this order.
                    field1 += field0
                    field0 = field1 - field0

                    list.Add(New GH_Number(field1))
                Next

                DA.SetDataList(0, list)
            End If
        End Sub


        ''' <summary> Gets the exposure of the Component_Fibonacci in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure

            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_Fibonacci. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.Fibonacci_24x24
            End Get
        End Property

        ''' <summary> Gets the GUID/ID for this specific component. </summary>
        Public Overrides ReadOnly Property ComponentGuid As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{FE99F302-3D0D-4389-8494-BD53F7935A02}")
            End Get
        End Property


        ''' <summary> Gets the long description of this component. </summary>
        Protected Overrides ReadOnly Property HelpDescription As String

            Get
                Return Me.Description + "<A href=""http://en.wikipedia.org/wiki/Fibonacci_number"" title=""维基百科上的斐波那契"" target=""_blank"">斐波那契序列</A>斐波那契数列是一系列的数值，其中每个值都是前两个的和。由于前两个值没有足够的前项，所以它们是手动设置的。默认系列使用{0,1}或{1,1}作为种子值。"
            End Get
        End Property

#End Region


    End Class


End Namespace
