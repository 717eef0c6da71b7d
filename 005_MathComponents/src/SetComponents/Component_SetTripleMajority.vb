' Computes the members found in at least two of three input lists and reports each one once. A is
' first reduced to its distinct members. B is then split: members shared with A go straight to the
' result, and members new to B are remembered. Finally, C contributes its members that are found
' in A or among those remembered B members. The result lists matches in the order they are met in
' B, then in C.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace SetComponents
Public Class Component_SetTripleMajority
	Inherits GH_Component

	Public Sub New()
		MyBase.New("集合多数", "Majority", "在三组集合中判定多数成员的存在。", "集合", "集合")
	End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{D4136A7B-7422-4660-9404-640474BD2725}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.SetMajority_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("集合A", "A", "第一个集合。", GH_ParamAccess.list)
        pManager.AddGenericParameter("集合B", "B", "第二个集合。", GH_ParamAccess.list)
        pManager.AddGenericParameter("集合C", "C", "第三个集合。", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "包含至少两个输入集中出现的全部唯一元素的集合。", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim SetA As New List(Of IGH_QuickCast)
        Dim SetB As New List(Of IGH_QuickCast)
        Dim SetC As New List(Of IGH_QuickCast)

        If DA.GetDataList(0, SetA) AndAlso DA.GetDataList(1, SetB) AndAlso DA.GetDataList(2, SetC) Then
            ' T1 collects the distinct members of A and TB those of B. T2 collects members already
            ' written to GR, so each member appears in the result only once.
            Dim T1 As New IGH_QuickCastTable
            Dim T2 As New IGH_QuickCastTable
            Dim TB As New IGH_QuickCastTable

            Dim GR As New List(Of IGH_QuickCast)

            ' Null members are ignored in all three lists, and repeated members of A are stored
            ' once.
            For i As Integer = 0 To SetA.Count - 1
                If SetA(i) IsNot Nothing AndAlso Not T1.IsDefined(SetA(i)) Then
                    T1.AddItem(SetA(i))
                End If
            Next

            For i As Integer = 0 To SetB.Count - 1
                If SetB(i) IsNot Nothing Then
                    ' Repeats inside one list do not count as two sets. For example, B = [5, 5]
                    ' with 5 absent from A and C leaves 5 out of the result.
                    If T1.IsDefined(SetB(i)) Then
                        If Not T2.IsDefined(SetB(i)) Then
                            T2.AddItem(SetB(i))
                            GR.Add(SetB(i))
                        End If
                    Else
                        ' B members are recorded in TB, so a C member matching anything from
                        ' A or B qualifies.
                        If Not TB.IsDefined(SetB(i)) Then TB.AddItem(SetB(i))
                    End If
                End If
            Next

            For i As Integer = 0 To SetC.Count - 1
                If SetC(i) IsNot Nothing Then
                    ' For example, A = [1, 2], B = [2, 3], C = [3, 1, 4] gives [2, 3, 1]. Here 2
                    ' comes from B, 3 and 1 come from C, and 4 appears in only one list.
                    If T1.IsDefined(SetC(i)) OrElse TB.IsDefined(SetC(i)) Then
                        If Not T2.IsDefined(SetC(i)) Then
                            T2.AddItem(SetC(i))
                            GR.Add(SetC(i))
                        End If
                    End If
                End If
            Next

            ' An empty list is output when no member is shared by two of the lists.
            DA.SetDataList(0, GR)

        End If

    End Sub

End Class
End Namespace
