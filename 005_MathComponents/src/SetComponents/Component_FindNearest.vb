' Returns the member of a list that lies closest to a single search value, measured by the
' quick-cast distance between them, together with that member's index. SolveInstance scans the
' list once and keeps the smallest distance seen along with its index. Null members are skipped,
' as are members that cannot be measured against the search value.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace SetComponents
Public Class Component_FindNearest
	Inherits GH_Component

	Public Sub New()
		MyBase.New("查找相似成员", "FSim", "查找集合中最相似的成员。", "集合", "集合")
	End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{B4D4235F-14FF-4d4e-A29A-B358DCD2BAF4}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.FindNearestMember_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("数据", "D", "用于搜索的数据。", GH_ParamAccess.item)
        pManager.AddGenericParameter("集合", "S", "被搜索的集合，", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("查到", "H", "S中最相近D的成员。", GH_ParamAccess.item)
        pManager.AddIntegerParameter("索引", "i", "集合中H的索引", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim Setdata As New List(Of IGH_QuickCast)
        Dim inputData As IGH_QuickCast = Nothing

        If DA.GetData(0, inputData) AndAlso DA.GetDataList(1, Setdata) Then

            ' Pi stays -1 until some member is measured, which is how the no-match case is
            ' detected afterwards. Pd starts at Double.MaxValue so any smaller distance replaces
            ' it.
            Dim Pi As Integer = -1
            Dim Pd As Double = Double.MaxValue
            For i As Integer = 0 To Setdata.Count - 1
                If Setdata(i) IsNot Nothing Then
                    Try
                        Dim dist As Double = inputData.QC_Distance(Setdata(i))
                        ' Strict less-than keeps the earlier index on ties, so distances 3, 1, 1
                        ' give index 1. A distance of zero cannot be beaten, so the scan stops
                        ' there.
                        If dist < Pd Then
                            Pd = dist : Pi = i
                            If Pd = 0.0 Then Exit For
                        End If
                    Catch ex As Exception
                        '在距离不定义时跳过检查。
                    End Try
                End If
            Next

            ' When no member could be measured, H is set to null and i to -1.
            If Pi < 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "S中的成员都不能被测量") : DA.SetData(0, Nothing) : DA.SetData(1, Pi) : Exit Sub
            DA.SetData(0, Setdata(Pi))
            DA.SetData(1, Pi)
        End If

    End Sub

End Class
End Namespace
