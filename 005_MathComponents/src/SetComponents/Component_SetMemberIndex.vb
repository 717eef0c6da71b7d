' Finds every position at which a given member occurs in a list and counts its occurrences.
' SolveInstance walks the list once and compares the member with each entry by quick-cast
' comparison, where zero means equal.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace SetComponents
Public Class Component_SetMemberIndex
	Inherits GH_Component

	Public Sub New()
		MyBase.New("成员索引", "MIndex", "查找集合中特定成员的出现次数。", "集合", "集合")
	End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{3FF27857-B988-417a-B495-B24C733DBD00}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.MemberIndex_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("集合", "S", "被操作的集合。", GH_ParamAccess.list)
        pManager.AddGenericParameter("成员", "M", "用于搜索的成员", GH_ParamAccess.item)

    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("索引", "I", "成员的索引", GH_ParamAccess.list)
        pManager.AddIntegerParameter("总数", "N", "成员的出现次数。", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim SetRaw As New List(Of IGH_QuickCast)
        Dim tokenRaw As IGH_QuickCast = Nothing

        If DA.GetDataList(0, SetRaw) AndAlso DA.GetData(1, tokenRaw) Then

            Dim Indicies As New List(Of Integer)
            ' Null entries never match but still occupy an index, so positions refer to the list
            ' as received. Searching for a in [a, null, b, a] gives I = [0, 3] and N = 2.
            For i As Integer = 0 To SetRaw.Count - 1
                If SetRaw(i) IsNot Nothing Then
                    If tokenRaw.QC_CompareTo(SetRaw(i)) = 0 Then
                        Indicies.Add(i)
                    End If
                End If
            Next

            DA.SetDataList(0, Indicies)
            DA.SetData(1, Indicies.Count)
        End If

    End Sub

End Class
End Namespace
