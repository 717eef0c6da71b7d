' Hidden component that fills a composite format string with values from a variable number of
' generic inputs. Input 0 holds the format, and each later input i feeds the {i-1} placeholder;
' VariableParameterMaintenance keeps this mapping by renumbering nicknames, names and descriptions
' whenever inputs change. SolveInstance converts each input to its script value, drops trailing
' empty slots and passes the rest to String.Format, reporting any format error as a runtime
' message.
Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace StringComponents
    <Obsolete> Public Class Component_FormatString_OBSOLETE
        Inherits GH_Component
        Implements IGH_VariableParameterComponent

        Public Sub New()
            MyBase.New("格式", "格式", "使用占位符和格式标签格式化一些文本", "集合", "文本")
        End Sub

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.FormatString_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C8203C3C-6BCD-4f8c-A906-BEFD92EBF0CB}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("格式", "F", "文本格式", GH_ParamAccess.item)
            ' Two data inputs at the start, registered with empty labels; maintenance turns them
            ' into the {0} and {1} inputs.
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)

            ' Called here so the initial data inputs receive their numbered names and
            ' descriptions.
            VariableParameterMaintenance()
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("文本", "T", "已格式化的文本", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim str As String = Nothing
            ' Without format text there is nothing to produce.
            If (Not DA.GetData(0, str)) Then Return

            Dim data = New List(Of Object)()
            Dim filled As Integer = 0
            ' Each data input becomes one slot in data, in input order, so a slot's position
            ' matches its tag number. Inputs without data still take a slot as Nothing so that
            ' later positions stay aligned.
            For i As Integer = 1 To Me.Params.Input.Count - 1
                Dim goo As IGH_Goo = Nothing
                If (DA.GetData(i, goo)) Then
                    If goo Is Nothing Then
                        data.Add(Nothing)
                    Else
                        ' ScriptVariable unwraps the Grasshopper goo into a plain .NET value,
                        ' which is what String.Format formats.
                        Dim val = goo.ScriptVariable()
                        If (val IsNot Nothing) Then
                            data.Add(val)
                        Else
                            data.Add(val)
                        End If
                    End If
                    ' filled tracks the count up to the last input that supplied data. With {0}
                    ' set, {1} empty, {2} set and {3} empty, filled is 3, so only the trailing
                    ' slot is dropped.
                    filled = data.Count
                Else
                    data.Add(Nothing)
                End If
            Next
            ' Empty inputs after the last one with data give no argument, so their tags still throw.
            data.RemoveRange(filled, data.Count - filled)

            ' A malformed format, or a tag beyond the argument count, throws. The error is shown
            ' on the component and no output is set.
            Try
                Dim res = String.Format(str, data.ToArray())
                DA.SetData(0, res)
            Catch ex As Exception
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
            End Try
        End Sub

        ' Allow parameter manipulation, but lock the fist input
        Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
            If side = GH_ParameterSide.Output Then Return False
            If index = 0 Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Index 0 is the format input and cannot be removed; every data input can be removed, down
        ''' to a format-only component.
        ''' </summary>
        Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
            If side = GH_ParameterSide.Output Then Return False
            If index = 0 Then Return False
            Return True
        End Function
        Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            ' New data inputs are generic objects, and their labels come from
            ' VariableParameterMaintenance, not from here.
            Return New Grasshopper.Kernel.Parameters.Param_GenericObject
        End Function
        Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            Return True
        End Function
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            ' Renumbers starting at input 1, so removing a middle input shifts the later tags
            ' down, and the input that was {2} becomes {1}. Nicknames are made immutable so the
            ' user cannot break the link between an input and its tag.
            For i As Integer = 1 To Me.Params.Input.Count - 1
                Dim p = Me.Params.Input(i)
                p.NickName = String.Format("{0}", i - 1)
                p.Name = String.Format("数据{0}", i - 1)
                ' Doubled braces escape to literal braces, so input 3 gets a description naming
                ' the {2} tag.
                p.Description = String.Format("要插入到{{{0}}}标签处的数据", i - 1)
                p.Optional = True
                p.MutableNickName = False
            Next
        End Sub
    End Class
End Namespace
