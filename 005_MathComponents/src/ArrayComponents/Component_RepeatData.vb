' Cycles a pattern list until the output holds exactly L items, cutting the pattern short when L
' is not a multiple of its length. A negative L is an error and an empty pattern gives no output,
' while L = 0 produces an empty list. An init code typed when placing the component sets L.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    Public Class Component_RepeatData
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("重复数据", "Repeat", "重复一个模式,直到它达到一定的长度。", "集合", "序列")
        End Sub

        ''' <summary>
        ''' Input index 1 is the length L, so a number typed as init code becomes the target length.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            MyBase.AssignInitCodeToInputParameter(1, code)
        End Sub


        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("数据", "D", "要重复的模式", GH_ParamAccess.list)
            pManager.AddIntegerParameter("长度", "L", "模式最终的长度", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("数据", "D", "已重复的数据", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim length As Integer
            If (DA.GetData(1, length)) Then
                If (length < 0) Then
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "模式长度不能为负数")
                Else
                    Dim pattern As New List(Of IGH_Goo)
                    If (DA.GetDataList(0, pattern) AndAlso (pattern.Count <> 0)) Then
                        Dim result As New List(Of IGH_Goo)
                        Dim patternIndex As Integer = -1
                        ' patternIndex returns to 0 when it reaches pattern.Count, so pattern
                        ' {A,B,C} with L = 7 gives A,B,C,A,B,C,A. L = 0 skips the loop and sets an
                        ' empty list.
                        For i As Integer = 1 To length
                            patternIndex = (patternIndex + 1)
                            If (patternIndex = pattern.Count) Then
                                patternIndex = 0
                            End If
                            result.Add(pattern(patternIndex))
                        Next
                        DA.SetDataList(0, result)
                    End If
                End If
            End If
        End Sub


        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{C40DC145-9E36-4a69-AC1A-6D825C654993}")
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return (GH_Exposure.secondary Or GH_Exposure.obscure)
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.Repeat_24x24
            End Get
        End Property

    End Class
End Namespace
