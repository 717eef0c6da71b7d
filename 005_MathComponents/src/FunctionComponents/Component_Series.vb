Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace FunctionComponents


    ''' <summary> Creates a component that constructs a series of numbers. </summary>
    Public Class Component_Series : Inherits GH_Component : Implements IGH_InitCodeAware

#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("系列", "系列", "创建数值系列。", "集合", "序列")
        End Sub


        ''' <summary> Sets initial parameters.  </summary>
        ''' <param name="code"> Initial code. </param>
        Public Sub SetInitCode(code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode

            ' Initial code typed on the canvas is assigned to input 2, the count.
            Me.AssignInitCodeToInputParameter(2, code)
        End Sub


        ''' <summary> Registers all the input parameters for this component. </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            pManager.AddNumberParameter("起始", "S", "系列中的第一个数", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("步长", "N", "每个连续数值的步长尺寸", GH_ParamAccess.item, 1.0)
            pManager.AddIntegerParameter("总数", "C", "此系列中的值数", GH_ParamAccess.item, 10)
        End Sub


        ''' <summary> Registers all the output parameters for this component. </summary>
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            pManager.AddNumberParameter("系列", "S", "数值系列", GH_ParamAccess.list)
        End Sub


        ''' <summary> This is the method that actually does the work.  </summary>
        ''' <param name="DA"> The DA object is used to retrieve from inputs and store in outputs.  </param>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

            Dim start As Double = Nothing
            Dim [step] As Double = Nothing
            ' Nothing on these value types is 0. They are only used after GetData fills them.
            Dim count As Integer = Nothing

            If (DA.GetData(0, start) AndAlso DA.GetData(1, [step]) AndAlso DA.GetData(2, count)) Then

                ' A negative count warns and outputs nothing.
                If (count < 0) Then

                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "具有负总数的系列已被忽略。")
                    Return
                End If

                ' A count of zero leaves the output empty and adds no message.
                If (count = 0) Then

                    Return
                End If

                Dim seriesResult As List(Of GH_Number) = New List(Of GH_Number)
                Dim value As Double = start

                ' This emits exactly count values, start through start+(count−1)·step. For
                ' example, S = 0, N = 1, C = 10 gives 0 to 9. A zero step repeats start, and a
                ' negative step descends.
                For i As Integer = 1 To count

                    seriesResult.Add(New GH_Number(value))
                    ' Repeated addition carries rounding forward. Adding 0.1 ten times from 0
                    ' gives 0.9999999999999999, not 1.
                    value += [step]
                Next

                DA.SetDataList(0, seriesResult)
            End If
        End Sub


        ''' <summary> Gets the exposure of the Component_Series in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure

            Get
                Return GH_Exposure.secondary
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_Series. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.Series_24x24
            End Get
        End Property

        ''' <summary> Gets the GUID/ID for this specific component. </summary>
        Public Overrides ReadOnly Property ComponentGuid As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{E64C5FB1-845C-4ab1-8911-5F338516BA67}")
            End Get
        End Property


        ''' <summary> Gets the long description of this component. </summary>
        Protected Overrides ReadOnly Property HelpDescription As String

            Get
                Return Me.Description + "这些数值根据{步长}值进行间隔。若需在固定数字范围内分配数值,请考虑改用[范围]电池。"
            End Get
        End Property

#End Region


    End Class


End Namespace
