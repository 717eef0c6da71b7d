' Looks up a value by key, where keys and values are parallel lists. The output is the value at
' the position of the first key that compares equal to the search key. Matching uses the
' quick-cast comparison, where a result of zero means equal.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace SetComponents
Public Class Component_KeyMemberSearch
	Inherits GH_Component


	Public Sub New()
		MyBase.New("键/值搜索", "KeySearch", "使用键值匹配来从集合中提取项", "集合", "集合")
	End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.FindKeyValue_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{1EDCC3CF-CF84-41d4-8204-561162CFE510}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("键值", "K", "键值列表", GH_ParamAccess.list)
        pManager.AddGenericParameter("值", "V", "值数据列表，每个键值对应一个。", GH_ParamAccess.list)
        pManager.AddGenericParameter("搜索", "S", "用于搜索的键值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "值列表中与搜索关键字匹配的结果项", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim InputKeys As New List(Of IGH_QuickCast)
        Dim InputValues As New List(Of IGH_Goo)
        Dim searchKey As IGH_QuickCast = Nothing

        If DA.GetDataList(0, InputKeys) AndAlso DA.GetDataList(1, InputValues) AndAlso DA.GetData(2, searchKey) Then

            ' Keys and values are paired by index, so unequal lengths stop the solve with a
            ' warning and no output.
            If InputKeys.Count <> InputValues.Count Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "你必须提供等量的键值和值") : Exit Sub
            End If

            ' The first match wins: with keys [a, b, a] and values [1, 2, 3], searching for a
            ' gives 1. Null keys are skipped.
            For i As Integer = 0 To InputKeys.Count - 1
                If InputKeys(i) IsNot Nothing AndAlso searchKey.QC_CompareTo(InputKeys(i)) = 0 Then
                    DA.SetData(0, InputValues(i)) : Exit Sub
                End If
            Next

            ' This is reached only when no key matched; the output stays empty and a remark names
            ' the search key.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, String.Format("搜索的键[{0}]未被找", searchKey.ToString()))

        End If


    End Sub
End Class
End Namespace
