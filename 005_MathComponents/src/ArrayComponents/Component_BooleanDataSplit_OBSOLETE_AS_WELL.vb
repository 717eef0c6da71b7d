Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports MathComponents.My.Resources

Namespace ArrayComponents

    ''' <summary>
    ''' Routes one item to either the True or the False output by a flag. It uses item access, so it
    ''' runs once per item and flag pair.
    ''' </summary>
    Public Class Component_BooleanDataSplit_OBSOLETE_AS_WELL
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Separate List [OBSOLETE]", _
                       "Separate", _
                       "Separate the items in a list with a custom filter.", _
                       "集合", _
                       "Streams")
        End Sub

        '''<summary>
        '''Exposure override for this component.
        '''</summary>
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' Hidden keeps it off the toolbar. Documents that already contain it still load it
                ' through its guid.
                Return GH_Exposure.hidden
            End Get
        End Property

        '''<summary>
        '''Registers all the input parameters for this component.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("数据", "D", "基准列表", GH_ParamAccess.item)
            pManager.AddBooleanParameter("Flag", "F", "Split redirection flag", GH_ParamAccess.item)
        End Sub

        '''<summary>
        '''Registers all the output parameters for this component.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("True", "T", "Items for {F = True}", GH_ParamAccess.item)
            pManager.AddGenericParameter("False", "F", "Items for {F = False}", GH_ParamAccess.item)
        End Sub

        '''<summary>
        '''This is the method that actually does the work.
        '''</summary>
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim fFlag As GH_Boolean = Nothing
            Dim iItem As IGH_Goo = Nothing

            ' The flag is read before the item. If either one is missing, neither output receives
            ' anything for this iteration.
            If Not DA.GetData(1, fFlag) Then Return
            If Not DA.GetData(0, iItem) Then Return

            ' Only one output is set per iteration, so the other output gets no value for that
            ' item.
            If fFlag.Value Then
                DA.SetData(0, iItem)
            Else
                DA.SetData(1, iItem)
            End If
        End Sub

        '''<summary>
        '''Returns the bitmap icon for this component.
        '''</summary>
        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return BooleanSplit_24x24
            End Get
        End Property

        '''<summary>
        '''Component guid.
        '''</summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Documents refer to this component by this guid, so it must not change.
                Return New Guid("{1D55B516-CEEC-4bf1-8864-08C895AB2A70}")
            End Get
        End Property

        '''<summary>
        '''Returns help description.
        '''</summary>
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description + " List separation is very similar to the [Cull Pattern] component, with the exception that both lists are provided as outputs."
            End Get
        End Property
    End Class

End Namespace
