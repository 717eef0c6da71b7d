' A base class and a family of fixed-size merge components that combine several data trees into
' one. Each subclass supplies only its list of input names, a GUID and an icon. The base class
' turns those names into optional tree-access inputs. On the first solve iteration it clears the
' output's volatile data and merges every input's volatile data into it, in input order.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data

Namespace MergeComponents

''' <summary>
''' Subclasses set the number of inputs through InputVariableNames, and the solve logic works the
''' same for any count.
''' </summary>
Public MustInherit Class Component_AbstractMerge
    Inherits GH_Component

    ''' <summary>
    ''' Category and subcategory are fixed here, so every merge variant appears in the same toolbar
    ''' tab.
    ''' </summary>
    Protected Sub New(sName As String, sAbbreviation As String, sDescription As String)
        MyBase.New(sName, sAbbreviation, sDescription, "集合", "树")
    End Sub

    ''' <summary>
    ''' One input is registered per entry, in array order; if the property returns Nothing, no
    ''' inputs are registered.
    ''' </summary>
    Protected MustOverride ReadOnly Property InputVariableNames As String()
    Protected MustOverride Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Public MustOverride Overrides ReadOnly Property ComponentGuid As Guid

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        If InputVariableNames IsNot Nothing Then
            Dim i As Integer = 0
            For Each sName As String In InputVariableNames
                ' The counter starts at 1, so name "A" gets the description "Input stream #1" and
                ' "B" gets "#2".
                i += 1
                pManager.AddGenericParameter(String.Format("流{0}", sName), sName, "Input stream #" & i, GH_ParamAccess.list)
            Next
            ' Inputs are registered with list access and then switched here to tree access and
            ' made optional. Whole trees therefore arrive with their paths, and an unconnected
            ' stream does not block the solve.
            For Each param As IGH_Param In Me.Params.Input
                param.Optional = True
                param.Access = GH_ParamAccess.tree
            Next
        End If
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("流", "S", "已合并的数据流", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' Every input's volatile data is read directly, so one pass at iteration 0 covers all the
        ' data and later iterations return at once.
        If DA.Iteration > 0 Then Return
        ' Output is written straight into the parameter's volatile data rather than through
        ' DA.SetData. Gap logic is turned off so the solver does not add filler entries for this
        ' iteration.
        DA.DisableGapLogic()
        'Clear the output structure first (important)
        Dim tree = CType(Me.Params.Output(0).VolatileData, GH_Structure(Of IGH_Goo))
        ' Clearing makes the merge start from an empty tree, so the output holds only this
        ' solution's merged inputs.
        tree.Clear()
        'Merge all input structures
        For i As Integer = 0 To Me.Params.Input.Count - 1
            Dim branch = CType(Me.Params.Input(i).VolatileData, GH_Structure(Of IGH_Goo))
            ' MergeStructure adds each input's branches to the tree. When two inputs share a path,
            ' the later input's items follow the earlier ones: A={0}:[1,2] and B={0}:[3] give
            ' {0}:[1,2,3].
            tree.MergeStructure(branch)
        Next
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Hidden exposure keeps these fixed-size variants off the component toolbar.
            Return GH_Exposure.hidden
        End Get
    End Property

End Class


''' <summary>
''' Operate on two streams of data.
''' </summary>
Public Class Component_Merge2
    Inherits Component_AbstractMerge
    Public Sub New()
        ' Name and nickname are both "合并" here, unlike the other variants, which use "Merge NN"
        ' and "MN".
        MyBase.New("合并", "合并", "Merge two streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            ' Two names give two inputs, "流A"/"A" and "流B"/"B".
            Return {"A", "B"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{86866576-6CC0-485a-9CD2-6F7D493F57F7}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            ' Returning Nothing leaves the component without a custom icon image.
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on three streams of data.
''' </summary>
Public Class Component_Merge3
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 03", "M3", "Merge three streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            Return {"A", "B", "C"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{481F0339-1299-43ba-B15C-C07891A8F822}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on four streams of data.
''' </summary>
Public Class Component_Merge4
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 04", "M4", "Merge four streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            Return {"A", "B", "C", "D"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{B5BE5D1F-717F-493c-B958-816957F271FD}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on five streams of data.
''' </summary>
Public Class Component_Merge5
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 05", "M5", "Merge five streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            Return {"A", "B", "C", "D", "E"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{F4B0F7B4-5A10-46c4-8191-58D7D66FFDFF}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on six streams of data.
''' </summary>
Public Class Component_Merge6
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 06", "M6", "Merge six streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            Return {"A", "B", "C", "D", "E", "F"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{AC9B4FAF-C9D5-4f6a-A5E9-58C0C2CAC116}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on eight streams of data.
''' </summary>
Public Class Component_Merge8
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 08", "M8", "Merge eight streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            Return {"A", "B", "C", "D", "E", "F", "G", "H"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{A70AA477-0109-4e75-BA73-78725DCA0274}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Operate on ten streams of data.
''' </summary>
Public Class Component_Merge10
    Inherits Component_AbstractMerge
    Public Sub New()
        MyBase.New("Merge 10", "M10", "Merge ten streams into one.")
    End Sub
    Protected Overrides ReadOnly Property InputVariableNames As String()
        Get
            ' Ten names give ten inputs, "流A" through "流J", described as streams #1 to #10.
            Return {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J"}
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{22F66FF6-D281-453c-BD8C-36ED24026783}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property
End Class

End Namespace
