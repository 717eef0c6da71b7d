' Collapses each run of equal neighbouring members into one, optionally treating the list as a
' loop, and reports how many members were dropped. Each member is compared only with the last
' member kept, so a run of any length reduces to its first element.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace SetComponents
Public Class Component_RemoveConsecutive
	Inherits GH_Component

	Public Sub New()
		MyBase.New("删除连续", "DCon", "删除集合中连续的相似成员。", "集合", "集合")
	End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{190D042C-2270-4bc1-81C0-4F90C170C9C9}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.RemoveConsecutive_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("集合", "S", "被操作的集合。", GH_ParamAccess.list)
        pManager.AddBooleanParameter("换行", "W", "若true，最后一个和第一个成员被认为是相邻的。", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("集合", "S", "已移除连续相同成员的集合。", GH_ParamAccess.list)
        pManager.AddIntegerParameter("总数", "N", "已移除成员数。", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim SetData As New List(Of IGH_QuickCast)
        Dim FoldedOver As Boolean = False

        If DA.GetDataList(0, SetData) AndAlso DA.GetData(1, FoldedOver) Then

            Dim GS As New List(Of IGH_QuickCast)
            Dim DR As Integer = 0

            ' Null members are left out of the output without being counted in N. For example, [1,
            ' 1, 2, 2, 2, 1] gives [1, 2, 1] with N = 3.
            For i As Integer = 0 To SetData.Count - 1
                If SetData(i) IsNot Nothing Then
                    ' The first non-null member is always kept and seeds the comparison.
                    If GS.Count = 0 Then GS.Add(SetData(i)) : Continue For

                    If GS(GS.Count - 1).QC_CompareTo(SetData(i)) = 0 Then
                        DR += 1
                    Else
                        GS.Add(SetData(i))
                    End If
                End If
            Next

            ' In wrap mode, a last member equal to the first is dropped once more, so the example
            ' above becomes [1, 2] with N = 4. A single remaining member is never compared with
            ' itself.
            If FoldedOver Then
                If GS.Count > 1 Then
                    If GS(0).QC_CompareTo(GS(GS.Count - 1)) = 0 Then
                        GS.RemoveAt(GS.Count - 1) : DR += 1
                    End If
                End If
            End If

            DA.SetDataList(0, GS)
            DA.SetData(1, DR)

        End If

    End Sub

End Class
End Namespace
