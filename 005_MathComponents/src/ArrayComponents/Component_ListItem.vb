' Two hidden Grasshopper components each return the one list element at a given index. Each reads
' its index input before its list input. Each stops with no output when an input is missing or the
' list is empty, and posts a warning instead of output when the index falls outside the list. The
' second component adds an optional wrap flag and an init-code hook that feeds its index input.
Imports Grasshopper
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel

Namespace ArrayComponents

    ''' <summary>
    ''' First variant: the index input has no default value and there is no wrap option, so any
    ''' index outside 0 to Count-1 is rejected.
    ''' </summary>
    Public Class Component_ListItem_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New( _
                "List item [OBSOLETE]", _
                "项", _
                "This component is obsolete. It has been replaced with a new ITEM component", _
                "集合", _
                "列表" _
            )
        End Sub

        ''' <summary>
        ''' Hidden exposure keeps this component off the toolbar panels.
        ''' </summary>
        Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "The input list", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "i", "The index to retrieve", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("元素", "E", "The element at L(i)", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
            ' The seed value is never used, because the method returns when GetData fails and
            ' otherwise overwrites it.
            Dim i = Integer.MinValue

            If Not DA.GetData(1, i) Then Return

            ' The index is checked before the list is fetched, so a negative index gives this
            ' warning even when the list input is missing or empty.
            If (i < 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Negative index supplied, no possible solution")
                Return
            End If

            Dim L As New List(Of Object)
            If Not DA.GetDataList(0, L) Then Return
            ' An empty list gives no output and no message, unlike the out-of-range cases below.
            If (L.Count = 0) Then Return

            ' Example: with 3 elements the valid indices are 0 to 2, so i = 3 gets this warning.
            If (i >= L.Count) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "提供的索引太大，无可能的解")
                Return
            End If

            ' The element is passed on as fetched, with no conversion.
            DA.SetData(0, L(i))
        End Sub

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As System.Guid
            Get
                ' Grasshopper identifies this component type in saved definitions by this GUID, so
                ' changing it breaks existing instances.
                Return New Guid("{6E2BA21A-2252-42f4-8D3F-F5E0F49CC4EF}")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Second variant: the index defaults to 0, and an optional wrap flag remaps the index into the
    ''' list before the range checks.
    ''' </summary>
    Public Class Component_ListItem_OBSOLETE_ASWELL
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New( _
                "列项", _
                "项", _
                "从列表中检索特定项。", _
                "集合", _
                "列表" _
            )
        End Sub

        ''' <summary>
        ''' Typed init code is routed to input 1, the index, and not to the list or the wrap flag.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
            ' The default of 0 lets the component return the first element when nothing is
            ' connected to the index input.
            pManager.AddIntegerParameter("索引", "i", "项索引", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("换行", "W", "使用列表边界来换行索引", _
                                         GH_ParamAccess.item, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("元素", "E", "第i项", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
            Dim i As GH_Integer = Nothing
            Dim wrap As GH_Boolean = Nothing

            ' AndAlso means the wrap flag is read only if the index read succeeded, and either
            ' failure ends the solve with no output.
            If Not (DA.GetData(1, i) AndAlso _
                DA.GetData(2, wrap)) Then Return

            Dim L As New List(Of IGH_Goo)
            If Not DA.GetDataList(0, L) Then Return
            If (L.Count = 0) Then Return

            ' Wrapping uses the list count, so it has to come after the empty-list exit, which
            ' keeps a zero count from ever reaching WrapInteger.
            If (wrap.Value) Then
                i = New GH_Integer(GH_MathUtil.WrapInteger(i.Value, L.Count))
            End If

            ' These range checks also run after wrapping, so any wrapped value still outside 0 to
            ' Count-1 is rejected with a warning.
            If (i.Value < 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "提供的索引太小，无可能的解")
                Return
            End If

            If (i.Value >= L.Count) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "提供的索引太大，无可能的解")
                Return
            End If

            DA.SetData(0, L(i.Value))
        End Sub

        Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.ListIndex_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As System.Guid
            Get
                Return New Guid("{285DDD8A-5398-4a3e-B3C2-361025711A51}")
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpDescription As String
            Get
                ' The help text is the base Description followed by the longer explanation of
                ' indexing and wrapping.
                Return MyBase.Description + _
                    "列表中的元素由其索引标识。第一个元素存储在索引0，第二个元素存储在索引1，依此类推。该电池允许你通过索引从列表中提取单个项。若换行为true，那么索引总是被重新映射(平铺)在索引的有效范围内。"
            End Get
        End Property
    End Class

End Namespace
