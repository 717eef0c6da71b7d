Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_Cull
    ''' </summary>
    Public Class Component_CullIndex
        Inherits GH_Component
        Implements IGH_InitCodeAware

        ''' <summary>
        ''' Removes the items at the given indices and keeps the remaining items in their original
        ''' order. With Wrap on, indices outside the list range are folded back into it.
        ''' </summary>
        Public Sub New()
            MyBase.New("剔除索引", "Cull i", "从列表中剔除(移除)索引的元素。", "集合", "序列")
        End Sub

        ''' <summary>
        ''' Init code typed when the component is placed goes to input 1, the index list.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要剔除的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "I", "剔除索引", GH_ParamAccess.list)
            pManager.AddBooleanParameter("换行", "W", "使用列表范围来换行索引", GH_ParamAccess.item, True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "已剔除的列表", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim _List As New List(Of IGH_Goo)
            Dim _Cull As New List(Of Integer)
            Dim Wrap As Boolean = False

            ' `_List.Count()` is converted to Boolean, so an empty list (count 0) ends the solve
            ' with no output. The solve also ends with no output if any of the three inputs fails
            ' to deliver data.
            If DA.GetDataList(0, _List) AndAlso
               DA.GetDataList(1, _Cull) AndAlso
               DA.GetData(2, Wrap) AndAlso
               _List.Count() Then
                ' With no indices given, the list passes through unchanged.
                If _Cull.Count() = 0 Then
                    DA.SetDataList(0, _List)
                Else
                    ' The SortedList is used only as a set of indices to drop. Duplicate indices
                    ' collapse into one key, and each list position is checked once against it.
                    Dim CullMap As New SortedList(Of Integer, Boolean)

                    For i As Integer = 0 To _Cull.Count - 1
                        Dim v = _Cull(i)
                        ' Example with a 5-item list and Wrap on: -1 becomes 4 and 7 becomes 2.
                        ' With Wrap off a warning is raised, but the raw value is still stored;
                        ' since no position equals it, nothing is removed for it.
                        If v < 0 OrElse
                           v >= _List.Count Then

                            If Wrap Then
                                v = GH_MathUtil.WrapInteger(v, _List.Count)
                            Else
                                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "剔除索引超出范围")
                            End If
                        End If

                        If Not CullMap.ContainsKey(v) Then
                            CullMap.Add(v, True)
                        End If
                    Next
                    Dim _NewList As New List(Of IGH_Goo)(_List.Count)

                    ' Items are copied in their original order, skipping only the positions found
                    ' in CullMap.
                    For i As Integer = 0 To _List.Count - 1
                        If Not CullMap.ContainsKey(i) Then
                            _NewList.Add(_List(i))
                        End If
                    Next

                    DA.SetDataList(0, _NewList)
                End If
            End If
        End Sub
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.CullIndex_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{501AECBB-C191-4d13-83D6-7EE32445AC50}")
            End Get
        End Property
    End Class
End Namespace
