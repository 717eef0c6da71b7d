' Splits one list into two outputs by walking the data and a list of boolean flags side by side.
' An item goes to output A when its flag is true and to output B otherwise. The flag list is
' reused cyclically, so a short pattern such as the default {True, False} repeats over the whole
' list. Both inputs are read and checked first, then a single pass fills two local lists that are
' written out together at the end.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports MathComponents.My.Resources

Namespace ArrayComponents

    Public Class Component_Dispatch
        Inherits GH_Component

        Public Sub New()
            MyBase.New("分发", "分发", "将列表中的项分发到两个目标列表中。", "集合", "列表")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "欲过滤之列表", GH_ParamAccess.list)
            ' Flags are read as a list so that a pattern of any length can drive the split, not
            ' just one flag per item.
            pManager.AddBooleanParameter("分发模式", "P", "分发模式", GH_ParamAccess.list)

            'Set the mode default to true/false
            CType(Params.Input(1), Param_Boolean).SetPersistentData(New Object() {True, False})
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表A", "A", "分发目标为True的值", GH_ParamAccess.list)
            pManager.AddGenericParameter("列表B", "B", "分发目标为False的值", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim data As New List(Of IGH_Goo)
            Dim mode As New List(Of Boolean)

            If Not DA.GetDataList(0, data) Then Return
            If Not DA.GetDataList(1, mode) Then Return
            ' If either list is empty, both outputs are left unset, and the flag list is never
            ' indexed while empty.
            If data.Count = 0 OrElse mode.Count = 0 Then Return

            ' modeID is the cursor into the flag list and wraps on its own, separately from di.
            Dim modeID As Integer = 0
            Dim dataList1 As New List(Of IGH_Goo)
            Dim dataList2 As New List(Of IGH_Goo)

            For di As Integer = 0 To data.Count - 1
                ' Example: data {A,B,C,D,E} with flags {True,True,False} gives A={A,B,D,E} and
                ' B={C}, because the fourth item wraps back to flag 0.
                If mode(modeID) Then
                    'True
                    dataList1.Add(data(di))
                Else
                    'False
                    dataList2.Add(data(di))
                End If

                'Move to the next mode flag
                modeID += 1
                If modeID >= mode.Count Then modeID = 0
            Next

            DA.SetDataList(0, dataList1)
            DA.SetDataList(1, dataList2)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' The flags are combined with Or, so the component is placed in the secondary
                ' group and is also marked obscure.
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return BooleanSplit_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{D8332545-21B2-4716-96E3-8559A9876E17}")
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description + "列表分发与[剔除模式]电池非常相似,但两个列表都作为输出提供了例外。<BR><BR>" + vbCrLf + _
                       "输入:<BR><BR>" + vbCrLf + _
                       "列表={<i>A, B, C, D, E, F, G, H, I, J, K, L, M, N</i>}<BR>" + vbCrLf + _
                       "分发模式={<i>True, False</i>}<BR><BR>" + vbCrLf + _
                       "结果:<BR><BR>" + vbCrLf + _
                       "列表A={A, C, E, G, I, K, M</i>}<BR>" + vbCrLf + _
                       "列表B={B, D, F, H, J, L, N</i>}"
            End Get
        End Property
    End Class

End Namespace
