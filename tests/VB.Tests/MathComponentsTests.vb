Imports Grasshopper.Kernel
Imports MathComponents.ArrayComponents

''' <summary>Jobs of 005_MathComponents (lists, trees, sets, text, domains, time, logic, merge), run through the host.</summary>
Public Class MathComponentsTests
    Private Shared Function Run(ParamArray lines As String()) As HostRun
        Return New HostRun().Do(lines)
    End Function

    Private Shared Function Warnings(run As HostRun, id As String) As String()
        Return run.Messages(id, GH_RuntimeMessageLevel.Warning)
    End Function

    Private Shared Function Errors(run As HostRun, id As String) As String()
        Return run.Messages(id, GH_RuntimeMessageLevel.Error)
    End Function

    Private Shared Function Branches(run As HostRun, id As String, output As Integer) As String()
        Dim tree = run(id).Params.Output(output).VolatileData
        Return tree.Paths.Select(Function(p) p.ToString() & "=" & String.Join(",", tree.Branch(p).Cast(Of Object).Select(Function(g) If(g Is Nothing, "null", g.ToString())))).ToArray()
    End Function

#Region "Lists"
    <Fact>
    Public Sub ListLengthReverseAndSort()
        Dim r = Run("place len Component_ListLength", "set len.0 a | b | c",
                    "place rev Component_ReverseList", "set rev.0 1 | 2 | 3",
                    "place s Component_SortList", "set s.0 3 | 1 | 2", "set s.1 c | a | b", "insert s input", "set s.2 x | y | z")
        Assert.Equal({"3"}, r.Out("len", 0))
        Assert.Equal({"3", "2", "1"}, r.Out("rev", 0))
        Assert.Equal({"1", "2", "3"}, r.Out("s", 0))
        Assert.Equal({"a", "b", "c"}, r.Out("s", 1))
        Assert.Equal({"y", "z", "x"}, r.Out("s", 2))
    End Sub

    <Fact>
    Public Sub MatchListLongestPadsInEveryMode()
        Dim r = Run("place m Component_MatchListLongest", "set m.0 a | b | c | d | e | f | g", "set m.1 1 | 2 | 3")
        Assert.Equal("重复最后", r("m").Message)
        Assert.Equal({"1", "2", "3", "3", "3", "3", "3"}, r.Out("m", 1))
        Dim modes = {"重复最先(&R)", "内插(&I)", "换行(&W)", "翻转(&F)"}
        Dim expected = {"1,1,1,1,1,2,3", "1,1,1,2,3,3,3", "1,2,3,1,2,3,1", "1,2,3,2,1,2,3"}
        For i = 0 To modes.Length - 1
            r.Do("menu m " & modes(i))
            Assert.Equal(expected(i), String.Join(",", r.Out("m", 1)))
            Assert.Equal(7, r.Out("m", 0).Length)
        Next
        r.Do("copy m2 m", "set m2.0 a | b | c | d | e | f | g", "set m2.1 1 | 2 | 3")
        Assert.Equal("翻转", r("m2").Message)
        Assert.Equal(r.Out("m", 1), r.Out("m2", 1))
    End Sub

    <Fact>
    Public Sub MatchListCrossReferenceFiltersByMode()
        Dim r = Run("place x Component_MatchListCrossReference", "set x.0 a | b | c", "set x.1 1 | 2 | 3")
        Assert.Equal("a,b,c,a,b,c,a,b,c", String.Join(",", r.Out("x", 0)))
        Assert.Equal("1,1,1,2,2,2,3,3,3", String.Join(",", r.Out("x", 1)))
        Dim modes = {"对角(&D)", "重合(&C)", "下三角(&L)", "(严格)下三角(&L)", "上三角(&U)", "(严格)上三角(&U)", "整体(&H)"}
        Dim counts = {6, 6, 6, 3, 6, 3, 9}
        For i = 0 To modes.Length - 1
            r.Do("menu x " & modes(i))
            Assert.Equal(counts(i), r.Out("x", 0).Length)
        Next
        r.Do("menu x (严格)下三角(&L)", "copy x2 x", "set x2.0 a | b | c", "set x2.1 1 | 2 | 3")
        Assert.Equal("b,c,c|1,1,2", String.Join(",", r.Out("x2", 0)) & "|" & String.Join(",", r.Out("x2", 1)))
        Assert.Equal("(严)下三角", r("x2").Message)
    End Sub

    <Fact>
    Public Sub CullNthPatternIndexAndDispatch()
        Dim r = Run("place n Component_CullNthItem", "set n.0 1 | 2 | 3 | 4 | 5 | 6", "set n.1 3",
                    "place p Component_CullPattern", "set p.0 1 | 2 | 3 | 4 | 5", "set p.1 true | false",
                    "place i Component_CullIndex", "set i.0 a | b | c | d", "set i.1 1 | -1",
                    "place d Component_Dispatch", "set d.0 1 | 2 | 3 | 4 | 5", "set d.1 true | false | false")
        Assert.Equal({"1", "2", "4", "5"}, r.Out("n", 0))
        Assert.Equal({"1", "3", "5"}, r.Out("p", 0))
        Assert.Equal({"a", "c"}, r.Out("i", 0))
        Assert.Equal({"1", "4"}, r.Out("d", 0))
        Assert.Equal({"2", "3", "5"}, r.Out("d", 1))
        r.Do("set n.1 1", "set i.2 false")
        Assert.Contains("频率必须至少为2", Errors(r, "n"))
        Assert.Contains("剔除索引超出范围", Warnings(r, "i"))
        Assert.Equal({"a", "c", "d"}, r.Out("i", 0))
    End Sub

    <Fact>
    Public Sub DuplicateRepeatStackAndPartition()
        Dim r = Run("place d Component_DuplicateData", "set d.0 a | b", "set d.1 2",
                    "place r Component_RepeatData", "set r.0 1 | 2 | 3", "set r.1 7",
                    "place s Component_StackData", "set s.0 a | b | c", "set s.1 1 | 2",
                    "place p Component_PartitionList", "set p.0 1 | 2 | 3 | 4 | 5 | 6", "set p.1 1 | 2")
        Assert.Equal({"a", "b", "a", "b"}, r.Out("d", 0))
        Assert.Equal({"1", "2", "3", "1", "2", "3", "1"}, r.Out("r", 0))
        Assert.Equal({"a", "b", "b", "c"}, r.Out("s", 0))
        Assert.Equal({"{0;0}=1", "{0;1}=2,3", "{0;2}=4", "{0;3}=5,6"}, Branches(r, "p", 0))
        r.Do("set d.2 false", "set d.1 -1", "set p.1 0")
        Assert.Contains("复制数必须是正数或零", Warnings(r, "d"))
        Assert.Contains("全部子列表尺寸的总和必须大于零", Errors(r, "p"))
        r.Do("set d.1 2")
        Assert.Equal({"a", "a", "b", "b"}, r.Out("d", 0))
    End Sub

    <Fact>
    Public Sub InsertReplaceAndItemIndex()
        Dim r = Run("place ins Component_InsertItems", "set ins.0 a | b | c", "set ins.1 X | Y", "set ins.2 0 | 2",
                    "place rep Component_ReplaceItems", "set rep.0 a | b | c", "set rep.1 X", "set rep.2 1",
                    "place ix Component_ItemIndex", "set ix.0 a | b | c", "set ix.1 c")
        Assert.Equal({"X", "a", "b", "Y", "c"}, r.Out("ins", 0))
        Assert.Equal({"a", "X", "c"}, r.Out("rep", 0))
        Assert.Equal({"2"}, r.Out("ix", 0))
        r.Do("set ix.1 q", "set ins.2 0 | 1 | 2")
        Assert.Equal({"-1"}, r.Out("ix", 0))
        Assert.Contains("你应该提供等量的项和索引。", Errors(r, "ins"))
        r.Do("set ins.2 -1", "set ins.3 false")
        Assert.Contains("不允许负指数", Errors(r, "ins"))
    End Sub

    <Fact>
    Public Sub ShiftSplitSubListAndListItem()
        Dim r = Run("place sh Component_ShiftList", "set sh.0 a | b | c | d",
                    "place sp Component_SplitList", "set sp.0 a | b | c | d", "set sp.1 1",
                    "place sub Component_SubList", "set sub.0 a | b | c | d", "set sub.1 2 To 5",
                    "place li Component_ListItemVariable", "set li.0 a | b | c", "set li.1 4")
        Assert.Equal({"b", "c", "d", "a"}, r.Out("sh", 0))
        Assert.Equal({"a"}, r.Out("sp", 0))
        Assert.Equal({"b", "c", "d"}, r.Out("sp", 1))
        Assert.Equal({"c", "d", "a", "b"}, r.Out("sub", 0))
        Assert.Equal({"2", "3", "0", "1"}, r.Out("sub", 1))
        Assert.Equal({"b"}, r.Out("li", 0))
        r.Do("set sh.2 false", "set sub.2 false", "set li.2 false")
        Assert.Equal({"b", "c", "d"}, r.Out("sh", 0))
        Assert.Equal({"c", "d"}, r.Out("sub", 0))
    End Sub

    <Fact>
    Public Sub NullsCombineReplaceAndFlag()
        ' Sift sends items to output 0 or 1, leaving nulls in the other output.
        Dim r = Run("place s Component_SiftPattern", "set s.0 a | b | c | d", "set s.1 0 | 1",
                    "place rn Component_ReplaceNull", "wire s.0 rn.0", "set rn.1 X | Y",
                    "place nul Component_IsNullOrInvalid", "wire s.0 nul.0",
                    "place c Component_CombineNonNulls", "wire s.0 c.0", "wire s.1 c.1")
        Assert.Equal({"a", Nothing, "c", Nothing}, r.Out("s", 0))
        Assert.Equal({"a", "X", "c", "Y"}, r.Out("rn", 0))
        Assert.Equal({"2"}, r.Out("rn", 1))
        Assert.Equal({"False", "True", "False", "True"}, r.Out("nul", 0))
        Assert.Equal("数据不存在", r.Out("nul", 2)(1))
        Assert.Equal({"a", "b", "c", "d"}, r.Out("c", 0))
        Assert.Equal({"0", "1", "0", "1"}, r.Out("c", 1))
        r.Do("set s.1 0 | 3")
        Assert.Contains("过滤索引3太大,数据将被完全丢弃", Warnings(r, "s"))
        r.Do("set s.1 -1")
        Assert.Contains("过滤索引必须等于或大于零", Errors(r, "s"))
    End Sub

    <Fact>
    Public Sub ReplaceNullReplacesInvalidsWhenToggled()
        Dim r = Run("place dd Component_DeconstructDomain", "set dd.0 NaN To 1 | 2 To 3",
                    "place rn Component_ReplaceNull", "wire dd.0 rn.0", "set rn.1 X",
                    "place nul Component_IsNullOrInvalid", "wire dd.0 nul.0")
        Assert.Equal({"NaN", "2"}, r.Out("rn", 0))
        Assert.Equal({"True", "False"}, r.Out("nul", 1))
        r.Do("menu rn 替换无效数据(&R)")
        Assert.Equal({"X", "2"}, r.Out("rn", 0))
        r.Do("copy rn2 rn", "wire dd.0 rn2.0", "set rn2.1 Z")
        Assert.Equal({"Z", "2"}, r.Out("rn2", 0))
    End Sub

    <Fact>
    Public Sub WeaveWithAndWithoutNullGaps()
        Dim r = Run("place w Component_Weave", "set w.0 0 | 1 | 1", "set w.1 a | b", "set w.2 1 | 2 | 3")
        Assert.Equal({"a", "1", "2", "b", "3"}, r.Out("w", 0))
        r.Do("menu w 插入空值(&I)")
        Assert.Equal("插入空值", r("w").Message)
        Assert.Equal({"a", "1", "2", "b", "3", Nothing}, r.Out("w", 0))
        r.Do("copy w2 w", "set w2.0 0 | 2", "set w2.1 a", "set w2.2 q")
        Assert.Equal({"a", Nothing}, r.Out("w2", 0))
        Assert.Contains("编织索引2超出边界{0 <= i < 2}", Errors(r, "w2"))
    End Sub

    <Fact>
    Public Sub RandomReduceKeepsTheRest()
        Dim r = Run("place rr Component_RandomReduce", "set rr.0 a | b | c | d | e", "set rr.1 2")
        Assert.Equal(3, r.Out("rr", 0).Length)
        Assert.Equal(3, r.Out("rr", 0).Distinct().Count())
        r.Do("set rr.1 0")
        Assert.Equal({"a", "b", "c", "d", "e"}, r.Out("rr", 0))
        r.Do("set rr.1 -1")
        Assert.Contains("缩减数不能为负数", Errors(r, "rr"))
    End Sub
#End Region

#Region "Trees"
    <Fact>
    Public Sub PathsBranchesAndItems()
        Dim r = Run("place p Component_PartitionList", "set p.0 1 | 2 | 3 | 4 | 5", "set p.1 2",
                    "place st Component_TreeStatistics", "wire p.0 st.0",
                    "place cp Component_ConstructBranchPath", "set cp.0 0 | 1",
                    "place dp Component_DeconstructBranchPath", "wire cp.0 dp.0",
                    "place tb Component_TreeBranch", "wire p.0 tb.0", "wire cp.0 tb.1",
                    "place ti Component_TreeItem", "wire p.0 ti.0", "set ti.1 {0;2}", "set ti.2 3")
        Assert.Equal({"{0;0}", "{0;1}", "{0;2}"}, r.Out("st", 0))
        Assert.Equal({"2", "2", "1"}, r.Out("st", 1))
        Assert.Equal({"3"}, r.Out("st", 2))
        Assert.Equal({"{0;1}"}, r.Out("cp", 0))
        Assert.Equal({"0", "1"}, r.Out("dp", 0))
        Assert.Equal({"{0;1}=3,4"}, Branches(r, "tb", 0))
        Assert.Equal({"5"}, r.Out("ti", 0))
        r.Do("menu tb 保持路径(&M)")
        Assert.Equal({"{0}=3,4"}, Branches(r, "tb", 0))
        r.Do("copy tb2 tb", "wire p.0 tb2.0", "set tb2.1 {0;7}")
        Assert.Equal({"{0}="}, Branches(r, "tb2", 0))
        Assert.Contains("路径{0;7}不存在于此树中", Warnings(r, "tb2"))
    End Sub

    <Fact>
    Public Sub RelativeItemsPairByOffset()
        Dim r = Run("place p Component_PartitionList", "set p.0 1 | 2 | 3 | 4", "set p.1 2",
                    "place ri Component_RelativeItem", "wire p.0 ri.0", "set ri.1 {+1}[-1]",
                    "place r2 Component_RelativeItem2", "wire p.0 r2.0", "set r2.1 a | b | c", "set r2.2 [+1]")
        Assert.Equal({"{0;0}=2"}, Branches(r, "ri", 0))
        Assert.Equal({"{0;0}=3"}, Branches(r, "ri", 1))
        r.Do("set ri.3 true")
        Assert.Equal({"{0;0}=1,2"}, Branches(r, "ri", 0))
        Assert.Equal({"{0;0}=4,3"}, Branches(r, "ri", 1))
        r.Do("set ri.1 {x}")
        Assert.Contains("偏移掩码不是有效值", Errors(r, "ri"))
        r.Do("set ri.1 [1] WRAP")
        Assert.Empty(r.Out("ri", 0))
        Assert.Empty(r.Out("r2", 0))
    End Sub
#End Region
End Class
