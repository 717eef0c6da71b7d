Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' Each solve picks the first input, in order 0, 1, 2, …, that holds a non-null item and
    ''' outputs that item together with the input's index. Inputs can be added or removed on the
    ''' canvas.
    ''' </summary>
    Public Class Component_CombineNonNulls
        Inherits GH_Component
        Implements IGH_VariableParameterComponent

        Public Sub New()
            MyBase.New("合并数据", "Combine", "合并几个输入中的非空项", "集合", "列表")
        End Sub

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.MergeValid_24x24
            End Get
        End Property


        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{E7C80FF6-0299-4303-BE36-3080977C14A1}")
            End Get
        End Property


        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)

            ' Both starting inputs are registered without names. The VariableParameterMaintenance
            ' call below numbers them and marks them optional.
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)
            pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)

            VariableParameterMaintenance()
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

            pManager.AddGenericParameter("结果", "R", "产生的尽可能少空值的数据", GH_ParamAccess.item)
            pManager.AddIntegerParameter("索引", "I", "被复制到结果中的项的输入索引", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            For i = 0 To Params.Input.Count - 1
                Dim _data As IGH_Goo = Nothing
                DA.GetData(i, _data)
                If _data IsNot Nothing Then
                    DA.SetData(0, _data)
                    DA.SetData(1, i)
                    Exit Sub
                End If
            Next

            DA.SetData(0, Nothing)
            DA.SetData(1, -1)
        End Sub

#Region "Variable Parameter"

        Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean _
            Implements IGH_VariableParameterComponent.CanInsertParameter

            Return side = GH_ParameterSide.Input
        End Function

        ''' <summary>
        ''' Only inputs may be removed.
        ''' </summary>
        Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean _
            Implements IGH_VariableParameterComponent.CanRemoveParameter
            If side = GH_ParameterSide.Output Then Return False
            ' With fewer than two inputs removal is refused, so at least one input always remains.
            If Params.Input.Count < 2 Then Return False
            Return True
        End Function

        Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param _
            Implements IGH_VariableParameterComponent.CreateParameter

            ' The new input gets no name here. VariableParameterMaintenance renumbers every input,
            ' this one included.
            Dim _param As New Grasshopper.Kernel.Parameters.Param_GenericObject
            Return _param
        End Function

        Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean _
            Implements IGH_VariableParameterComponent.DestroyParameter

            Return True
        End Function

        ''' <summary>
        ''' Renumbers inputs after they change so the nicknames 0, 1, 2, … equal the indices that
        ''' SolveInstance writes to I. Nicknames are locked so users cannot break that match. Inputs
        ''' are optional so an empty one does not stop the component from solving.
        ''' </summary>
        Public Sub VariableParameterMaintenance() _
            Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For i = 0 To Params.Input.Count - 1
                Dim _p As IGH_Param = Params.Input(i)
                _p.MutableNickName = False
                _p.NickName = String.Format("{0}", i)
                _p.Name = String.Format("输入{0}", i)
                _p.Description = "要合并的数据"
                _p.Optional = True
            Next
        End Sub

#End Region

    End Class
End Namespace
