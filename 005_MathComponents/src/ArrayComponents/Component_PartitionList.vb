' Cuts a list into consecutive chunks whose lengths cycle through the size list S, putting each
' chunk in its own branch under the input's target path. Sizes restart from the beginning when S
' runs out, so S = {3,2} on seven items gives chunks of 3, 2 and 2. A size of zero makes an empty
' branch, a negative size is reported and treated as zero, and the last chunk may be shorter than
' its size. The default sizes are 3 and 2.
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    Public Class Component_PartitionList
        Inherits GH_Component

        Public Sub New()
            MyBase.New("划分列表", "Partition", "将列表划分为子列表", "集合", "列表")
            ' Hidden here turns off the component's viewport preview; it does not affect the
            ' toolbar entry.
            Me.Hidden = True
        End Sub

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.PartitionList_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return (GH_Exposure.primary Or GH_Exposure.obscure)
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{5A93246D-2595-4c28-BC2D-90657634F92A}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要划分的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("尺寸", "S", "划分的尺寸", GH_ParamAccess.list)
            Dim param As Param_Integer = CType(pManager.Param(1), Param_Integer)
            param.SetPersistentData(New Object() {3, 2})
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("块", "C", "列表块", GH_ParamAccess.tree)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim list As New List(Of IGH_Goo)
            Dim sizes As New List(Of Integer)
            DA.GetDataList(0, list)
            DA.GetDataList(1, sizes)
            ' An empty list or an empty size list gives no output at all, not even an empty tree.
            If ((list.Count <> 0) AndAlso (sizes.Count <> 0)) Then
                Dim total As Integer = 0
                For i As Integer = 0 To (sizes.Count - 1)
                    If (sizes(i) < 0) Then
                        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "划分的部分列表长度不能为负数。")
                        sizes(i) = 0
                    End If
                    total += sizes(i)
                Next
                ' This check prevents an endless loop: when every size is zero, the loop would
                ' only add empty branches and start would never advance.
                If (total = 0) Then
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部子列表尺寸的总和必须大于零")
                Else
                    Dim sizeIndex As Integer = -1
                    Dim start As Integer = 0
                    Dim tree As New GH_Structure(Of IGH_Goo)
                    ' Branch paths are built by appending the chunk counter to this path, so {0}
                    ' becomes {0;0}, {0;1} and so on.
                    Dim path As GH_Path = DA.ParameterTargetPath(0)
                    Dim branch As Integer = -1
                    Do
                        branch = (branch + 1)
                        sizeIndex = (sizeIndex + 1)
                        If (sizeIndex >= sizes.Count) Then
                            sizeIndex = 0
                        End If
                        Dim size As Integer = sizes(sizeIndex)
                        ' A zero size still uses up a branch number. For example, S = {2,0} on
                        ' four items gives branch 0 with two items, branch 1 empty, and branch 2
                        ' with two items.
                        If (size = 0) Then
                            tree.EnsurePath(path.AppendElement(branch))
                        Else
                            Dim first As Integer = start
                            Dim last As Integer = (start + size)
                            last = Math.Min(last, list.Count)
                            If (first >= last) Then
                                Exit Do
                            End If
                            Dim chunk As New List(Of IGH_Goo)
                            For i As Integer = first To (last - 1)
                                chunk.Add(list(i))
                            Next
                            tree.AppendRange(chunk, path.AppendElement(branch))
                            start = last
                            If (start >= list.Count) Then
                                Exit Do
                            End If
                        End If
                    Loop
                    DA.SetDataTree(0, tree)
                End If
            End If
        End Sub
    End Class
End Namespace
