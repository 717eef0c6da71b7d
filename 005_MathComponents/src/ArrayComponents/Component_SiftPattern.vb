Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types


Namespace ArrayComponents
    ''' <summary>
    ''' ud_Sift
    ''' </summary>
    Public Class Component_SiftPattern
        Inherits GH_Component
        Implements IGH_VariableParameterComponent

        ''' <summary>
        ''' Deals list items into several output lists by a repeating pattern of output indices. The
        ''' number of outputs is set on the canvas.
        ''' </summary>
        Public Sub New()
            MyBase.New("筛选模式", "Sift", "在列表中使用重复的索引模式来筛选元素。", "集合", "列表")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要筛选的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("筛选模式", "P", "筛选模式", GH_ParamAccess.list)

            ' The default pattern 0, 0, 1, 1 sends items alternately, two at a time, to outputs 0
            ' and 1.
            DirectCast(Me.Params.Input(1), Param_Integer).SetPersistentData({0, 0, 1, 1})
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            ' Outputs are registered nameless with item access. VariableParameterMaintenance below
            ' switches them to list access and names them.
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)
            Me.VariableParameterMaintenance()
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim items As New List(Of IGH_Goo)()
            Dim pattern As New List(Of Integer)()

            If DA.GetDataList(0, items) AndAlso
                DA.GetDataList(1, pattern) Then

                ' An empty list or empty pattern returns without setting any output.
                If items.Count = 0 OrElse
                    pattern.Count = 0 Then Return

                Dim _Result As New List(Of List(Of IGH_Goo))

                ' Every output list is pre-filled with one null per input item. This keeps all
                ' outputs index-aligned with the input: item i sits at position i in exactly one
                ' output and is null at i in the others.
                For i = 0 To Me.Params.Output.Count - 1
                    Dim group As New List(Of IGH_Goo)()
                    For j = 0 To items.Count - 1
                        group.Add(Nothing)
                    Next

                    _Result.Add(group)
                Next

                Dim patternIndex As Integer = 0
                ' The pattern is cycled, with patternIndex wrapping back to 0. Example: items
                ' A..E, pattern 0, 0, 1, 1 and two outputs give output 0 = A, B, null, null, E and
                ' output 1 = null, null, C, D, null.
                For i = 0 To items.Count - 1
                    Dim index As Integer = pattern(patternIndex)
                    patternIndex += 1
                    If patternIndex >= pattern.Count Then
                        patternIndex = 0
                    End If

                    ' A negative pattern value raises an error, and that item stays null in every
                    ' output.
                    If index < 0 Then
                        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "过滤索引必须等于或大于零")
                        Continue For
                    End If


                    ' A pattern value with no matching output raises a warning, and the item is
                    ' dropped, left null everywhere.
                    If index >= _Result.Count Then
                        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("过滤索引{0}太大,数据将被完全丢弃", index))
                        Continue For
                    End If


                    _Result(index)(i) = items(i)
                Next

                For i = 0 To Me.Params.Output.Count - 1
                    DA.SetDataList(i, _Result(i))
                Next
            End If
        End Sub


        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.SiftPattern_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As System.Guid
            Get
                Return New Guid("{3249222F-F536-467a-89F4-F0353FBA455A}")
            End Get
        End Property

        ''' <summary>
        ''' Only outputs are variable.
        ''' </summary>
        Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
            Return (side = GH_ParameterSide.Output)
        End Function

        Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
            If side = GH_ParameterSide.Input Then Return False
            ' Removal needs at least two outputs, so one output always remains.
            If Me.Params.Output.Count < 2 Then Return False
            Return True
        End Function

        Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            Return New Param_GenericObject()
        End Function

        Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            Return True
        End Function

        ''' <summary>
        ''' Runs over outputs after each change. It forces list access, which SolveInstance needs
        ''' for SetDataList, and locks nicknames to the output index that pattern values refer to.
        ''' </summary>
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For i = 0 To Me.Params.Output.Count - 1
                Dim p = Me.Params.Output(i)
                p.Access = GH_ParamAccess.list
                p.MutableNickName = False
                p.NickName = String.Format("{0}", i)
                p.Name = String.Format("输出{0}", i)
                p.Description = String.Format("筛选索引{0}的输出", i)
            Next
        End Sub
    End Class
End Namespace
