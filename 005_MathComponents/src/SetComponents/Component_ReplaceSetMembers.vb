' Replaces or removes the members of a list that compare equal to any item of a find list. With no
' replacement items, matching members are deleted. Otherwise the find and replacement lists are
' paired by index, and each match is swapped for its partner. Each member is tested against the
' find list in order, and the first match decides.
Imports Grasshopper.Kernel

Imports Grasshopper.Kernel.Types

Namespace SetComponents
Public Class Component_ReplaceSetMembers
	Inherits GH_Component

	Public Sub New()
		MyBase.New("替换成员", "替换", "替换一个集合中的成员。", "集合", "集合")
	End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{BAFAC914-EDE4-4a59-A7B2-CC41BC3DE961}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.ReplaceMember_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("集合", "S", "被操作的集合。", GH_ParamAccess.list)
        pManager.AddGenericParameter("查找", "F", "要替换的项", GH_ParamAccess.list)
        pManager.AddGenericParameter("替换", "R", "要用于替换的项", GH_ParamAccess.list)
        pManager(2).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "已替换成员的集合。", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim OldSet As New List(Of IGH_QuickCast)
        Dim Find As New List(Of IGH_QuickCast)
        Dim Replace As New List(Of IGH_QuickCast)

        If DA.GetDataList(0, OldSet) AndAlso DA.GetDataList(1, Find) Then
            DA.GetDataList(2, Replace)

            ' An empty set produces no output at all, while an empty find list passes the set
            ' through unchanged.
            If OldSet.Count = 0 Then Exit Sub
            If Find.Count = 0 Then
                DA.SetDataList(0, OldSet) : Exit Sub
            End If

            Dim NewSet As New List(Of IGH_QuickCast)
            ' In removal mode, a member is kept unless it equals some find item; null members are
            ' kept.
            If Replace.Count = 0 Then
                For i As Integer = 0 To OldSet.Count - 1
                    Dim called As Boolean = True
                    For j As Integer = 0 To Find.Count - 1
                        If OldSet(i) IsNot Nothing AndAlso Find(j) IsNot Nothing AndAlso OldSet(i).QC_CompareTo(Find(j)) = 0 Then
                            called = False : Exit For
                        End If
                    Next

                    If called Then
                        NewSet.Add(OldSet(i))
                    End If
                Next

            Else
                ' F and R are paired by index, so their lengths must agree in replacement mode.
                If Find.Count <> Replace.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "你必须提供等量的F和R项") : Exit Sub
                End If

                ' Each member is replaced at most once, and the replacement is not looked up
                ' again. With F = [a, b] and R = [b, c], the set [a, b] becomes [b, c], not [c,
                ' c].
                For i As Integer = 0 To OldSet.Count - 1
                    Dim Item = OldSet(i)
                    For j As Integer = 0 To Find.Count - 1
                        If Item IsNot Nothing AndAlso Find(j) IsNot Nothing AndAlso Item.QC_CompareTo(Find(j)) = 0 Then
                            Item = Replace(j) : Exit For
                        End If
                    Next

                    ' Null members and members with no match are written at their original
                    ' position, so the result has the same length as the input.
                    NewSet.Add(Item)
                Next
            End If

            DA.SetDataList(0, NewSet)

        End If

    End Sub

End Class
End Namespace
