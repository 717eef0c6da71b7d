' Repeats each data item by the count at the same position in a stack pattern, cycling the pattern
' when the data is longer. With the defaults {A,B,C,D} and {1,2,3,4}, the output is
' A,B,B,C,C,C,D,D,D,D. Empty data or an empty pattern gives no output.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    Public Class Component_StackData
        Inherits GH_Component

        Public Sub New()
            MyBase.New("堆叠数据", "堆叠", "复制数据列表中的单个项", "集合", "序列")
        End Sub

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{5FA4E736-0D82-4af0-97FB-30A79F4CBF41}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("数据", "D", "要堆叠的数据", GH_ParamAccess.list)
            pManager.AddIntegerParameter("堆叠", "S", "堆叠模式", GH_ParamAccess.list)
            Dim param As Param_GenericObject = CType(pManager(0), Param_GenericObject)
            Dim param2 As Param_Integer = CType(pManager(1), Param_Integer)
            ' Persistent defaults let the component produce a result even when no wires are
            ' connected.
            param.SetPersistentData(New Object() {"A", "B", "C", "D"})
            param2.SetPersistentData(New Object() {1, 2, 3, 4})
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("数据", "D", "已堆叠的数据", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim data As New List(Of IGH_Goo)
            If (DA.GetDataList(0, data) AndAlso (data.Count <> 0)) Then
                Dim pattern As New List(Of Integer)
                If (DA.GetDataList(1, pattern) AndAlso (pattern.Count <> 0)) Then
                    Dim result As New List(Of IGH_Goo)
                    Dim patternIndex As Integer = -1
                    ' patternIndex advances once per data item and resets to 0 past the end, so
                    ' pattern {2} on {A,B} gives A,A,B,B.
                    For i As Integer = 0 To (data.Count - 1)
                        patternIndex = (patternIndex + 1)
                        If (patternIndex >= pattern.Count) Then
                            patternIndex = 0
                        End If
                        ' A count of zero or less drops the item entirely, because a For loop from
                        ' 1 never runs; pattern {1,0} on {A,B,C} gives A,C.
                        For j As Integer = 1 To pattern(patternIndex)
                            result.Add(data(i))
                        Next
                    Next
                    DA.SetDataList(0, result)
                End If
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return (GH_Exposure.secondary Or GH_Exposure.obscure)
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.Stack_24x24
            End Get
        End Property
    End Class
End Namespace
