Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_Cull_OBSOLETE 已过时
    ''' </summary>
    Public Class Component_CullIndex_OBSOLETE
        Inherits GH_Component
        ''' <summary>
        ''' Same names and list behaviour as Component_CullIndex, but with no Wrap input. It has its
        ''' own GUID.
        ''' </summary>
        Public Sub New()
            MyBase.New("剔除索引", "Cull i", "从列表中剔除(移除)索引的元素。", "集合", "序列")
        End Sub
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要剔除的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "I", "剔除索引", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "已剔除的列表", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim _List As New List(Of IGH_Goo)
            ' Indices are read as GH_Integer and compared through `.Value`.
            Dim _Cull As New List(Of GH_Integer)
            ' The list count is converted to Boolean here too, so an empty list ends the solve
            ' with no output.
            If DA.GetDataList(0, _List) AndAlso
              DA.GetDataList(1, _Cull) AndAlso
              _List.Count() Then

                If _Cull.Count() = 0 Then
                    DA.SetDataList(0, _List)
                Else

                    Dim _NewList As New List(Of IGH_Goo)(_List.Count)

                    ' Each item is tested against every index, so the cost is items × indices. A
                    ' negative or too-large index simply never matches and is ignored without a
                    ' message.
                    For i As Integer = 0 To _List.Count - 1
                        Dim _Keep As Boolean = True

                        For j As Integer = 0 To _Cull.Count - 1
                            If i = _Cull(j).Value Then
                                _Keep = False
                                Exit For
                            End If
                        Next

                        If _Keep Then
                            _NewList.Add(_List(i))
                        End If
                    Next

                    DA.SetDataList(0, _NewList)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Hidden exposure keeps this component off the toolbar.
        ''' </summary>
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.CullIndex_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{6568E019-F59C-4984-84D6-96BD5BFBE9E7}")
            End Get
        End Property
    End Class
End Namespace
