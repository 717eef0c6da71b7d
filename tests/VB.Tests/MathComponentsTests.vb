Imports Grasshopper.Kernel
Imports MathComponents.ArrayComponents

''' <summary>Jobs of 005_MathComponents (lists, trees, sets, text, domains, time, logic, merge), run through the host.</summary>
Public Class MathComponentsTests
    ''' <summary>
    ''' Each test builds a fresh host run from its own command lines, so no component state carries
    ''' over from one test to another.
    ''' </summary>
    Private Shared Function Run(ParamArray lines As String()) As HostRun
        Return New HostRun().Do(lines)
    End Function

    Private Shared Function Warnings(run As HostRun, id As String) As String()
        Return run.Messages(id, GH_RuntimeMessageLevel.Warning)
    End Function

    Private Shared Function Errors(run As HostRun, id As String) As String()
        Return run.Messages(id, GH_RuntimeMessageLevel.Error)
    End Function

    ''' <summary>
    ''' Renders each branch as path=items, with null items written as the word null and an empty
    ''' branch as the path and = alone, so both the tree shape and the gaps are asserted.
    ''' </summary>
    Private Shared Function Branches(run As HostRun, id As String, output As Integer) As String()
        Dim tree = run(id).Params.Output(output).VolatileData
        Return tree.Paths.Select(Function(p) p.ToString() & "=" & String.Join(",", tree.Branch(p).Cast(Of Object).Select(Function(g) If(g Is Nothing, "null", g.ToString())))).ToArray()
    End Function

#Region "Lists"
    <Fact>
    Public Sub ListLengthReverseAndSort()
        ' Input 0 holds the sort keys and every later input is carried along in key order: keys
        ' 3,1,2 sort to 1,2,3, which takes items from positions 1,2,0, so c,a,b becomes a,b,c and
        ' the inserted x,y,z becomes y,z,x.
        Dim r = Run("place len Component_ListLength", "set len.0 a | b | c",
                    "place rev Component_ReverseList", "set rev.0 1 | 2 | 3",
                    "place s Component_SortList", "set s.0 3 | 1 | 2", "set s.1 c | a | b", "insert s input", "set s.2 x | y | z")
        Assert.Equal({"3"}, r.Out("len", 0))
        Assert.Equal({"3", "2", "1"}, r.Out("rev", 0))
        Assert.Equal({"1", "2", "3"}, r.Out("s", 0))
        Assert.Equal({"a", "b", "c"}, r.Out("s", 1))
        Assert.Equal({"y", "z", "x"}, r.Out("s", 2))
        ' A renamed value input renames its output; the key keeps its own names.
        r.Do("rename s.2 Q", "rename s.0 K2")
        Assert.Equal("Q", r("s").Params.Output(2).NickName)
        Assert.NotEqual("K2", r("s").Params.Output(0).NickName)
    End Sub

    <Fact>
    Public Sub MatchListLongestPadsInEveryMode()
        ' Seven items are matched against three, and by default the shorter list is padded by
        ' repeating its last item; the component's message shows the current mode.
        Dim r = Run("place m Component_MatchListLongest", "set m.0 a | b | c | d | e | f | g", "set m.1 1 | 2 | 3")
        Assert.Equal("重复最后", r("m").Message)
        Assert.Equal({"1", "2", "3", "3", "3", "3", "3"}, r.Out("m", 1))
        Dim modes = {"重复最先(&R)", "内插(&I)", "换行(&W)", "翻转(&F)"}
        ' Expected padding of 1,2,3 up to seven items, one entry per mode in the same order as
        ' modes: the first fills the front with copies of 1, the second spreads each item over two
        ' or three slots, the third cycles, and the fourth runs back and forth.
        Dim expected = {"1,1,1,1,1,2,3", "1,1,1,2,2,3,3", "1,2,3,1,2,3,1", "1,2,3,2,1,2,3"}
        For i = 0 To modes.Length - 1
            r.Do("menu m " & modes(i))
            Assert.Equal(expected(i), String.Join(",", r.Out("m", 1)))
            ' List A already has seven items, so output 0 stays at length 7 in every mode.
            Assert.Equal(7, r.Out("m", 0).Length)
        Next
        ' The copy is made after the last menu choice, so both its message and its padding must
        ' show that the chosen mode travels with a copy.
        r.Do("copy m2 m", "set m2.0 a | b | c | d | e | f | g", "set m2.1 1 | 2 | 3")
        Assert.Equal("翻转", r("m2").Message)
        Assert.Equal(r.Out("m", 1), r.Out("m2", 1))
    End Sub

    <Fact>
    Public Sub MatchListCrossReferenceFiltersByMode()
        ' With no mode chosen, every A item is paired with every B item, A cycling fastest, so 3
        ' by 3 gives nine pairs.
        Dim r = Run("place x Component_MatchListCrossReference", "set x.0 a | b | c", "set x.1 1 | 2 | 3")
        Assert.Equal("a,b,c,a,b,c,a,b,c", String.Join(",", r.Out("x", 0)))
        Assert.Equal("1,1,1,2,2,2,3,3,3", String.Join(",", r.Out("x", 1)))
        Dim modes = {"对角(&D)", "重合(&C)", "下三角(&L)", "(严格)下三角(&L)", "上三角(&U)", "(严格)上三角(&U)", "整体(&H)"}
        ' Pair counts on a 3 by 3 grid, one per mode: the strict triangles keep the 3 pairs on one
        ' side of the diagonal, the non-strict ones add the 3 diagonal pairs for 6, and the whole
        ' grid keeps all 9.
        Dim counts = {6, 6, 6, 3, 6, 3, 9}
        For i = 0 To modes.Length - 1
            r.Do("menu x " & modes(i))
            Assert.Equal(counts(i), r.Out("x", 0).Length)
        Next
        r.Do("menu x (严格)下三角(&L)", "copy x2 x", "set x2.0 a | b | c", "set x2.1 1 | 2 | 3")
        ' The strict lower triangle of a,b,c by 1,2,3 keeps only the pairs whose A index is above
        ' the B index: (b,1), (c,1) and (c,2).
        Assert.Equal("b,c,c|1,1,2", String.Join(",", r.Out("x2", 0)) & "|" & String.Join(",", r.Out("x2", 1)))
        Assert.Equal("(严)下三角", r("x2").Message)
    End Sub

    <Fact>
    Public Sub CullNthPatternIndexAndDispatch()
        ' Cull nth with frequency 3 drops the 3rd and 6th items, the true,false pattern repeats
        ' over five items and keeps the odd positions, and dispatch repeats its three-value mask
        ' so that only items 1 and 4 go to output 0.
        Dim r = Run("place n Component_CullNthItem", "set n.0 1 | 2 | 3 | 4 | 5 | 6", "set n.1 3",
                    "place p Component_CullPattern", "set p.0 1 | 2 | 3 | 4 | 5", "set p.1 true | false",
                    "place i Component_CullIndex", "set i.0 a | b | c | d", "set i.1 1 | -1",
                    "place d Component_Dispatch", "set d.0 1 | 2 | 3 | 4 | 5", "set d.1 true | false | false")
        Assert.Equal({"1", "2", "4", "5"}, r.Out("n", 0))
        Assert.Equal({"1", "3", "5"}, r.Out("p", 0))
        ' Index -1 counts from the end, so indices 1 and -1 remove b and d.
        Assert.Equal({"a", "c"}, r.Out("i", 0))
        Assert.Equal({"1", "4"}, r.Out("d", 0))
        Assert.Equal({"2", "3", "5"}, r.Out("d", 1))
        ' A frequency of 1 is rejected with an error; with input 2 of cull index set to false,
        ' index -1 is out of range, so only b is removed and a warning is raised.
        r.Do("set n.1 1", "set i.2 false")
        Assert.Contains("频率必须至少为2", Errors(r, "n"))
        Assert.Contains("剔除索引超出范围", Warnings(r, "i"))
        Assert.Equal({"a", "c", "d"}, r.Out("i", 0))
    End Sub

    <Fact>
    Public Sub DuplicateRepeatStackAndPartition()
        ' Duplicate lists a,b twice in order, repeat cycles 1,2,3 out to length 7, stack cycles
        ' the counts 1,2 over a,b,c, and partition cycles the sizes 1,2 over six numbers into four
        ' branches.
        Dim r = Run("place d Component_DuplicateData", "set d.0 a | b", "set d.1 2",
                    "place r Component_RepeatData", "set r.0 1 | 2 | 3", "set r.1 7",
                    "place s Component_StackData", "set s.0 a | b | c", "set s.1 1 | 2",
                    "place p Component_PartitionList", "set p.0 1 | 2 | 3 | 4 | 5 | 6", "set p.1 1 | 2")
        Assert.Equal({"a", "b", "a", "b"}, r.Out("d", 0))
        Assert.Equal({"1", "2", "3", "1", "2", "3", "1"}, r.Out("r", 0))
        Assert.Equal({"a", "b", "b", "c"}, r.Out("s", 0))
        Assert.Equal({"{0;0}=1", "{0;1}=2,3", "{0;2}=4", "{0;3}=5,6"}, Branches(r, "p", 0))
        ' A negative copy count is only a warning, while a size list holding just 0 sums to zero,
        ' which partition rejects with an error.
        r.Do("set d.2 false", "set d.1 -1", "set p.1 0")
        Assert.Contains("复制数必须是正数或零", Warnings(r, "d"))
        Assert.Contains("全部子列表尺寸的总和必须大于零", Errors(r, "p"))
        ' With input 2 false the copies of each item sit together, a,a,b,b, instead of repeating
        ' the whole list.
        r.Do("set d.1 2")
        Assert.Equal({"a", "a", "b", "b"}, r.Out("d", 0))
    End Sub

    <Fact>
    Public Sub InsertReplaceAndItemIndex()
        ' Insert indices refer to the original list, so X at 0 and Y at 2 give X,a,b,Y,c; replace
        ' puts X at index 1, and item index finds c at 2.
        Dim r = Run("place ins Component_InsertItems", "set ins.0 a | b | c", "set ins.1 X | Y", "set ins.2 0 | 2",
                    "place rep Component_ReplaceItems", "set rep.0 a | b | c", "set rep.1 X", "set rep.2 1",
                    "place ix Component_ItemIndex", "set ix.0 a | b | c", "set ix.1 c")
        Assert.Equal({"X", "a", "b", "Y", "c"}, r.Out("ins", 0))
        Assert.Equal({"a", "X", "c"}, r.Out("rep", 0))
        Assert.Equal({"2"}, r.Out("ix", 0))
        ' A missing item gives index -1, and three indices for two items is an error.
        r.Do("set ix.1 q", "set ins.2 0 | 1 | 2")
        Assert.Equal({"-1"}, r.Out("ix", 0))
        Assert.Contains("你应该提供等量的项和索引。", Errors(r, "ins"))
        ' With input 3 set to false a negative index is refused with an error.
        r.Do("set ins.2 -1", "set ins.3 false")
        Assert.Contains("不允许负指数", Errors(r, "ins"))
    End Sub

    <Fact>
    Public Sub ShiftSplitSubListAndListItem()
        ' Shift moves by one with wrapping by default; sub list over 2 To 5 on four items wraps
        ' the indices 2,3,4,5 to 2,3,0,1; list item at index 4 on three items wraps to b.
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
        ' With input 2 false, items that would wrap are dropped instead: shift loses the item
        ' pushed off the end, sub list keeps only indices 2 and 3, and the reversed domain 3 To 1
        ' yields d,c,b in descending order.
        r.Do("set sh.2 false", "set sub.2 false", "set li.2 false")
        Assert.Equal({"b", "c", "d"}, r.Out("sh", 0))
        Assert.Equal({"c", "d"}, r.Out("sub", 0))
        Assert.Equal({"d", "c", "b"}, r.Do("set sub.1 3 To 1").Out("sub", 0))
    End Sub

    <Fact>
    Public Sub NullsCombineReplaceAndFlag()
        ' Sift sends items to output 0 or 1, leaving nulls in the other output.
        Dim r = Run("place s Component_SiftPattern", "set s.0 a | b | c | d", "set s.1 0 | 1",
                    "place rn Component_ReplaceNull", "wire s.0 rn.0", "set rn.1 X | Y",
                    "place nul Component_IsNullOrInvalid", "wire s.0 nul.0",
                    "place c Component_CombineNonNulls", "wire s.0 c.0", "wire s.1 c.1",
                    "place rs Component_ReplaceSetMembers", "wire s.0 rs.0", "set rs.1 a", "set rs.2 X",
                    "place rf Component_ReplaceSetMembers", "set rf.0 a | b", "wire s.1 rf.1")
        ' Pattern 0,1 sends a and c to output 0 and b and d to output 1, each leaving a null gap
        ' in the other output.
        Assert.Equal({"a", Nothing, "c", Nothing}, r.Out("s", 0))
        ' Replacing set members leaves the null items untouched while a becomes X.
        Assert.Equal({"X", Nothing, "c", Nothing}, r.Out("rs", 0))
        Assert.Equal({"a"}, r.Out("rf", 0))
        ' The two nulls are filled from X,Y in turn, and output 1 counts the replacements made.
        Assert.Equal({"a", "X", "c", "Y"}, r.Out("rn", 0))
        Assert.Equal({"2"}, r.Out("rn", 1))
        ' Output 0 flags the two nulls that sift left in its first output.
        Assert.Equal({"False", "True", "False", "True"}, r.Out("nul", 0))
        Assert.Equal("数据不存在", r.Out("nul", 2)(1))
        ' Combine takes each item from input 0 unless it is null, otherwise from input 1, and
        ' output 1 records which input supplied it.
        Assert.Equal({"a", "b", "c", "d"}, r.Out("c", 0))
        Assert.Equal({"0", "1", "0", "1"}, r.Out("c", 1))
        ' Index 3 has no matching output among the two, so those items are dropped with a warning,
        ' whereas a negative index is an error.
        r.Do("set s.1 0 | 3")
        Assert.Contains("过滤索引3太大,数据将被完全丢弃", Warnings(r, "s"))
        r.Do("set s.1 -1")
        Assert.Contains("过滤索引必须等于或大于零", Errors(r, "s"))
    End Sub

    <Fact>
    Public Sub ReplaceNullReplacesInvalidsWhenToggled()
        ' The domain NaN To 1 deconstructs to a NaN start, which is invalid but not null.
        Dim r = Run("place dd Component_DeconstructDomain", "set dd.0 NaN To 1 | 2 To 3",
                    "place rn Component_ReplaceNull", "wire dd.0 rn.0", "set rn.1 X",
                    "place nul Component_IsNullOrInvalid", "wire dd.0 nul.0")
        ' By default only nulls are replaced, so the NaN passes through unchanged while output 1
        ' still flags it as invalid.
        Assert.Equal({"NaN", "2"}, r.Out("rn", 0))
        Assert.Equal({"True", "False"}, r.Out("nul", 1))
        ' After the menu toggle invalid values are replaced as well, and the copy made afterwards
        ' keeps the toggle.
        r.Do("menu rn 替换无效数据(&R)")
        Assert.Equal({"X", "2"}, r.Out("rn", 0))
        r.Do("copy rn2 rn", "wire dd.0 rn2.0", "set rn2.1 Z")
        Assert.Equal({"Z", "2"}, r.Out("rn2", 0))
    End Sub

    <Fact>
    Public Sub WeaveWithAndWithoutNullGaps()
        ' Pattern 0,1,1 takes one item from a,b and then two from 1,2,3, repeating until the lists
        ' run out: a,1,2 then b,3, and the stream that is already empty is skipped.
        Dim r = Run("place w Component_Weave", "set w.0 0 | 1 | 1", "set w.1 a | b", "set w.2 1 | 2 | 3")
        Assert.Equal({"a", "1", "2", "b", "3"}, r.Out("w", 0))
        ' With null insertion on, an exhausted stream still takes its turn and leaves a null at
        ' the end.
        r.Do("menu w 插入空值(&I)")
        Assert.Equal("插入空值", r("w").Message)
        Assert.Equal({"a", "1", "2", "b", "3", Nothing}, r.Out("w", 0))
        ' Pattern index 2 names a stream that does not exist among the copy's two streams, so an
        ' error is raised and that slot becomes null.
        r.Do("copy w2 w", "set w2.0 0 | 2", "set w2.1 a", "set w2.2 q")
        Assert.Equal({"a", Nothing}, r.Out("w2", 0))
        Assert.Contains("编织索引2超出边界{0 <= i < 2}", Errors(r, "w2"))
    End Sub

    <Fact>
    Public Sub RandomReduceKeepsTheRest()
        ' Removing 2 of 5 leaves 3 distinct items still in their original order; which items go is
        ' random and is not asserted.
        Dim r = Run("place rr Component_RandomReduce", "set rr.0 a | b | c | d | e", "set rr.1 2")
        Assert.Equal(3, r.Out("rr", 0).Length)
        Assert.Equal(3, r.Out("rr", 0).Distinct().Count())
        Assert.Equal(r.Out("rr", 0).OrderBy(Function(s) s).ToArray(), r.Out("rr", 0))
        ' Zero removes nothing, and a negative count is an error.
        r.Do("set rr.1 0")
        Assert.Equal({"a", "b", "c", "d", "e"}, r.Out("rr", 0))
        r.Do("set rr.1 -1")
        Assert.Contains("缩减数不能为负数", Errors(r, "rr"))
    End Sub
#End Region

#Region "Trees"
    <Fact>
    Public Sub PathsBranchesAndItems()
        ' Partitioning five numbers by 2 gives branches {0;0}, {0;1} and {0;2} of sizes 2, 2 and
        ' 1; index 3 on the one-item branch {0;2} comes back as its only item, 5.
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
        ' Branch {0;1} holds 3 and 4 and by default keeps its original path.
        Assert.Equal({"{0;1}=3,4"}, Branches(r, "tb", 0))
        Assert.Equal({"5"}, r.Out("ti", 0))
        r.Do("menu tb 保持路径(&M)")
        ' After the menu choice the same branch is output under path {0}.
        Assert.Equal({"{0}=3,4"}, Branches(r, "tb", 0))
        r.Do("copy tb2 tb", "wire p.0 tb2.0", "set tb2.1 {0;7}")
        ' A path missing from the tree yields an empty branch together with a warning.
        Assert.Equal({"{0}="}, Branches(r, "tb2", 0))
        Assert.Contains("路径{0;7}不存在于此树中", Warnings(r, "tb2"))
    End Sub

    <Fact>
    Public Sub RelativeItemsPairByOffset()
        ' Four numbers by 2 give {0;0}=1,2 and {0;1}=3,4, and the mask {+1}[-1] pairs each item
        ' with the item one index lower in the next branch, so only 2 and 3 form a pair.
        Dim r = Run("place p Component_PartitionList", "set p.0 1 | 2 | 3 | 4", "set p.1 2",
                    "place ri Component_RelativeItem", "wire p.0 ri.0", "set ri.1 {+1}[-1]",
                    "place r2 Component_RelativeItem2", "wire p.0 r2.0", "set r2.1 a | b | c", "set r2.2 [+1]")
        Assert.Equal({"{0;0}=2"}, Branches(r, "ri", 0))
        Assert.Equal({"{0;0}=3"}, Branches(r, "ri", 1))
        r.Do("set ri.3 true")
        ' With input 3 true the index offset wraps within the branch, so 1 also finds a partner,
        ' 4, and both items of the first branch are paired.
        Assert.Equal({"{0;0}=1,2"}, Branches(r, "ri", 0))
        Assert.Equal({"{0;0}=4,3"}, Branches(r, "ri", 1))
        r.Do("set ri.1 {x}")
        ' Text that is not a valid offset mask is an error.
        Assert.Contains("偏移掩码不是有效值", Errors(r, "ri"))
        r.Do("set ri.1 [1] WRAP")
        ' The mask [1] WRAP produces no pairs here, and neither does the second relative-item
        ' component.
        Assert.Empty(r.Out("ri", 0))
        Assert.Empty(r.Out("r2", 0))
    End Sub
#End Region

#Region "Sets"
    <Fact>
    Public Sub UnionIntersectionDifferences()
        ' Intersection with an inserted third input keeps only 2 and 3, the values present in all
        ' three sets.
        Dim r = Run("place u Component_SetUnion", "set u.0 1 | 2", "set u.1 2 | 3",
                    "place i Component_SetIntersection", "set i.0 1 | 2 | 3", "set i.1 2 | 3 | 4", "insert i input", "set i.2 9 | 2 | 3",
                    "place d Component_SetDifference", "set d.0 1 | 2 | 3", "set d.1 2",
                    "place x Component_SetSymmetricDifference", "set x.0 1 | 2", "set x.1 2 | 3",
                    "place m Component_SetTripleMajority", "set m.0 a | b", "set m.1 b | c", "set m.2 c | d | a",
                    "place m2 Component_SetTripleMajority", "set m2.0 a", "set m2.1 b | b", "set m2.2 c | c",
                    "place io Component_SetIntersection_OBSOLETE", "set io.0 1 | 2 | 3", "set io.1 3 | 2 | 2")
        Assert.Equal({"1", "2", "3"}, r.Out("u", 0))
        Assert.Equal({"2", "3"}, r.Out("i", 0))
        Assert.Equal({"1", "3"}, r.Out("d", 0))
        Assert.Equal({"1", "3"}, r.Out("x", 0))
        ' Triple majority keeps the items found in at least two of the three sets, here b, c and
        ' a; a repeat inside one set counts once, so m2, where every item sits in a single set, is
        ' empty.
        Assert.Equal({"b", "c", "a"}, r.Out("m", 0))
        Assert.Empty(r.Out("m2", 0))
        ' The obsolete intersection returns B's items in B's order, repeated 2 included.
        Assert.Equal({"3", "2", "2"}, r.Out("io", 0))
        ' Numbers from a number output and the same numbers typed as text are one member.
        r.Do("place k Component_SortList", "set k.0 2 | 1", "wire k.0 u.1", "insert u input", "set u.2 3")
        Assert.Equal({"1", "2", "3"}, r.Out("u", 0))
    End Sub

    <Fact>
    Public Sub SubsetDisjointAndProduct()
        ' Subset checks that B lies inside A, disjoint checks that A and B share nothing, and the
        ' product pairs items by index into one branch per pair.
        Dim r = Run("place s Component_IsSubset", "set s.0 1 | 2 | 3", "set s.1 3 | 1",
                    "place j Component_IsDisjoint", "set j.0 1 | 2", "set j.1 3 | 4",
                    "place p Component_SetCarthesianProduct", "set p.0 a | b", "set p.1 1 | 2")
        Assert.Equal({"True"}, r.Out("s", 0))
        Assert.Equal({"True"}, r.Out("j", 0))
        Assert.Equal({"{0;0}=a,1", "{0;1}=b,2"}, Branches(r, "p", 0))
        r.Do("set s.1 4", "set j.1 2", "set p.1 1")
        Assert.Equal({"False"}, r.Out("s", 0))
        Assert.Equal({"False"}, r.Out("j", 0))
        ' The product needs equal counts, so two items against one is an error.
        Assert.Contains("A和B必须具有相同的基数", Errors(r, "p"))
    End Sub

    <Fact>
    Public Sub MembersSearchReplaceAndConsecutive()
        ' Passing values through sort outputs turns typed text into numbers: the set 9,1,5 becomes
        ' 1,5,9, so the nearest member to 4.2 is 5, at index 1.
        Dim r = Run("place ks Component_SortList", "set ks.0 9 | 1 | 5", "place kd Component_SortList", "set kd.0 4.2",
                    "place n Component_FindNearest", "wire kd.0 n.0", "wire ks.0 n.1",
                    "place k Component_KeyMemberSearch", "set k.0 x | y | z", "set k.1 1 | 2 | 3", "set k.2 y",
                    "place mi Component_SetMemberIndex", "set mi.0 a | b | a", "set mi.1 a",
                    "place rc Component_RemoveConsecutive", "set rc.0 a | a | b | b | a", "set rc.1 true",
                    "place rs Component_ReplaceSetMembers", "set rs.0 a | b | a | c", "set rs.1 a", "set rs.2 X")
        Assert.Equal({"5"}, r.Out("n", 0))
        Assert.Equal({"1"}, r.Out("n", 1))
        ' Key y maps to value 2, and member index finds a at 0 and 2, with output 1 giving the
        ' count.
        Assert.Equal({"2"}, r.Out("k", 0))
        Assert.Equal({"0", "2"}, r.Out("mi", 0))
        Assert.Equal({"2"}, r.Out("mi", 1))
        ' With input 1 true the list wraps, so the last a joins the first run: a,b remain and 3
        ' items are removed.
        Assert.Equal({"a", "b"}, r.Out("rc", 0))
        Assert.Equal({"3"}, r.Out("rc", 1))
        Assert.Equal({"X", "b", "X", "c"}, r.Out("rs", 0))
        r.Do("place n2 Component_FindNearest", "set n2.0 abd", "set n2.1 xyz | abc", "set k.2 q", "set rc.1 false", "set rs.2 X | Y")
        ' For text, nearest means closest spelling: abd is closer to abc than to xyz.
        Assert.Equal({"abc"}, r.Out("n2", 0))
        ' A key that is not found raises only a remark, not a warning.
        Assert.Contains("搜索的键[q]未被找", r.Messages("k", GH_RuntimeMessageLevel.Remark))
        ' With input 1 false the last a no longer joins the first run, so a,b,a remain.
        Assert.Equal({"a", "b", "a"}, r.Out("rc", 0))
        ' Two replacements for one search item is a warning.
        Assert.Contains("你必须提供等量的F和R项", Warnings(r, "rs"))
        r.Do("set k.1 1")
        ' One value for three keys is also a warning.
        Assert.Contains("你必须提供等量的键值和值", Warnings(r, "k"))
    End Sub
#End Region

#Region "Text"
    <Fact>
    Public Sub JoinSplitLengthAndChars()
        ' Split treats each character of ,; as a separator; text to chars gives the characters on
        ' output 0 and their character codes on output 1.
        Dim r = Run("place j Component_TextJoin", "set j.0 a | b | c", "set j.1 -",
                    "place s Component_TextSplit", "set s.0 a,b;c", "set s.1 ,;",
                    "place l Component_TextLength", "set l.0 hello",
                    "place ch Component_TextToChars", "set ch.0 Ab",
                    "place t Component_TextTrim", "set t.0 ""  x  """, "set t.2 false",
                    "place f Component_Fragment", "set f.0 abcdef", "set f.1 2", "set f.2 3")
        Assert.Equal({"a-b-c"}, r.Out("j", 0))
        Assert.Equal({"a", "b", "c"}, r.Out("s", 0))
        Assert.Equal({"5"}, r.Out("l", 0))
        Assert.Equal({"A", "b"}, r.Out("ch", 0))
        Assert.Equal({"65", "98"}, r.Out("ch", 1))
        ' Fragment takes 3 characters from zero-based index 2 of abcdef, giving cde.
        Assert.Equal({"cde"}, r.Out("f", 0))
        r.Do("set f.1 -1")
        ' A negative start is an error, while a start past the end of the text is only a warning.
        Assert.Contains("起始索引必须等于或大于零", Errors(r, "f"))
        r.Do("set f.1 9")
        Assert.Contains("开始索引超出文本结尾", Warnings(r, "f"))
    End Sub

    <Fact>
    Public Sub CasingFormatAndConcatenate()
        ' Casing takes a culture name on input 1: the Turkish culture turns i into a dotted
        ' capital İ, and ß stays as it is.
        Dim r = Run("place c Component_Casing", "set c.0 Straße i", "set c.1 tr-TR",
                    "place co Component_Casing_OBSOLETE", "set co.0 aB",
                    "place f Component_FormatText", "set f.0 {0:0.00} and {1}", "place k Component_SortList", "set k.0 3.14159", "wire k.0 f.2", "set f.3 x",
                    "place fo Component_FormatString_OBSOLETE", "set fo.0 {1}{0}", "set fo.1 a", "set fo.2 b",
                    "place f2 Component_FormatText", "set f2.0 <{0}/{1}>", "set f2.3 q",
                    "place fo2 Component_FormatString_OBSOLETE", "set fo2.0 <{0}/{1}>", "set fo2.2 q",
                    "place cc Component_Concatenate", "set cc.0 a", "set cc.1 b", "menu cc 分隔符(&S) > +",
                    "place c2 Component_Concatenate_OBSOLETE", "set c2.0 a", "set c2.1 b")
        Assert.Equal({"STRAßE İ"}, r.Out("c", 0))
        Assert.Equal({"AB"}, r.Out("co", 0))
        Assert.Equal({"ab"}, r.Out("co", 1))
        ' Format text reads its arguments from input 2 onward, so {0} is 3.14159 shown with two
        ' decimals and {1} is x.
        Assert.Equal({"3.14 and x"}, r.Out("f", 0))
        ' The obsolete format reads its arguments from input 1 onward, so {1}{0} with a,b gives
        ' ba.
        Assert.Equal({"ba"}, r.Out("fo", 0))
        ' An argument left unset formats as nothing, and both versions agree.
        Assert.Equal({"</q>"}, r.Out("f2", 0))
        Assert.Equal({"</q>"}, r.Out("fo2", 0))
        ' The separator picked from the menu goes between the parts, while the obsolete
        ' concatenate joins them directly.
        Assert.Equal({"a+b"}, r.Out("cc", 0))
        Assert.Equal({"ab"}, r.Out("c2", 0))
        ' The copy keeps the separator; the placeholder {5} with fewer arguments is an error.
        r.Do("copy cc2 cc", "set cc2.0 x", "set cc2.1 y", "set f.1 de-DE", "set f.0 {5}")
        Assert.Equal({"x+y"}, r.Out("cc2", 0))
        Assert.NotEmpty(Errors(r, "f"))
    End Sub

    <Fact>
    Public Sub ReplaceSortMatchAndDistance()
        Dim r = Run("place rt Component_ReplaceText", "set rt.0 aaaa", "set rt.1 aa", "set rt.2 a",
                    "place so Component_SortString", "set so.0 b | a | C", "set so.1 2 | 1 | 3",
                    "place s2 Component_SortString_OBSOLETE", "set s2.0 b | a", "set s2.1 2 | 1",
                    "place m Component_TextMatch", "set m.0 Hello", "set m.1 H*o", "set m.2 ^h",
                    "place d Component_TextDistance", "set d.0 kitten", "set d.1 sitting")
        ' A single pass replaces each aa in aaaa with a, giving aa.
        Assert.Equal({"aa"}, r.Out("rt", 0))
        ' Sort string orders the texts by the keys 2,1,3, so a comes first, and the keys come out
        ' sorted on output 1.
        Assert.Equal({"a", "b", "C"}, r.Out("so", 0))
        Assert.Equal({"1", "2", "3"}, r.Out("so", 1))
        Assert.Equal({"a", "b"}, r.Out("s2", 0))
        Assert.Equal({"False"}, r.Out("m", 0))
        ' Edit distance from kitten to sitting is 3: two substitutions and one insertion.
        Assert.Equal({"3"}, r.Out("d", 0))
        r.Do("menu rt 递归", "set m.3 false", "set d.1 KITTEN", "set so.1 1")
        ' The recursive menu mode repeats the replacement until no aa is left, so aaaa goes to aa
        ' and then to a.
        Assert.Equal({"a"}, r.Out("rt", 0))
        Assert.Equal({"True"}, r.Out("m", 0))
        ' Compared case-sensitively every letter of KITTEN differs from kitten, giving 6; with
        ' input 2 false the distance drops to 0.
        Assert.Equal({"6"}, r.Out("d", 0))
        ' Three texts against one key is an error.
        Assert.Contains("你必须提供相同量的键值和值", Errors(r, "so"))
        r.Do("copy rt2 rt", "set rt2.0 bbbb", "set rt2.1 bb", "set rt2.2 b", "set d.2 false")
        ' The copy keeps recursive mode, so bbbb ends as a single b.
        Assert.Equal({"b"}, r.Out("rt2", 0))
        r.Do("set rt2.0 banana", "set rt2.1 a", "set rt2.2 aa")
        ' When the replacement contains the search text, one pass is applied: banana becomes
        ' baanaanaa.
        Assert.Equal({"baanaanaa"}, r.Out("rt2", 0))
        Assert.Equal({"0"}, r.Out("d", 0))
    End Sub
#End Region

#Region "Domains"
    <Fact>
    Public Sub ConstructDivideAndDeconstructDomains()
        ' Dividing 0 To 10 into 2 gives 0 To 5 and 5 To 10, and 7 falls into the part at index 1.
        Dim r = Run("place c Component_ConstructDomain", "set c.0 2", "set c.1 5",
                    "place d Component_DivideInterval", "set d.0 0 To 10", "set d.1 2",
                    "place dd Component_DeconstructDomain", "wire c.0 dd.0",
                    "place inc Component_Includes", "set inc.0 7", "wire c.0 inc.1",
                    "place f Component_FindDomain", "wire d.0 f.0", "set f.1 7",
                    "place rm Component_RemapNumbers", "set rm.0 7", "wire c.0 rm.1", "set rm.2 0 To 1",
                    "place cons Component_MakeConsecutiveDomains", "set cons.0 1 | 2 | 3",
                    "place b Component_NumericBounds", "set b.0 4 | -1 | 2")
        Assert.Equal({"2 To 5"}, r.Out("c", 0))
        Assert.Equal({"0 To 5", "5 To 10"}, r.Out("d", 0))
        Assert.Equal({"2", "5"}, {r.Out("dd", 0)(0), r.Out("dd", 1)(0)})
        Assert.Equal({"False", "2"}, {r.Out("inc", 0)(0), r.Out("inc", 1)(0)})
        Assert.Equal({"1", "1"}, {r.Out("f", 0)(0), r.Out("f", 1)(0)})
        ' Remapping 7 from 2 To 5 onto 0 To 1 gives (7 − 2) / 3 ≈ 1.667, past the end of the
        ' target, while output 1 holds it at 1.
        Assert.Equal({"1.666666667", "1"}, {r.Out("rm", 0)(0), r.Out("rm", 1)(0)})
        ' Input 0 gives step lengths, so 1,2,3 give running sums 1,3,6 and the domains 1 To 3 and
        ' 3 To 6; with input 1 false the numbers themselves become the bounds.
        Assert.Equal({"1 To 3", "3 To 6"}, r.Out("cons", 0))
        Assert.Equal({"-1 To 4"}, r.Out("b", 0))
        r.Do("set f.1 20", "set cons.1 false", "set f.2 true")
        ' 20 lies in no part, so output 0 is -1.
        Assert.Equal({"-1", "1"}, {r.Out("f", 0)(0), r.Out("f", 1)(0)})
        Assert.Equal({"1 To 2", "2 To 3"}, r.Out("cons", 0))
        r.Do("set d.0 ten")
        ' Domain text that cannot be parsed is an error and leaves the output empty.
        Assert.NotEmpty(Errors(r, "d"))
        Assert.Empty(r.Out("d", 0))
    End Sub

    <Fact>
    Public Sub TwoDimensionalDomains()
        ' Dividing the 2D domain 2 times along the first direction and once along the second gives
        ' two halves of 0 To 2, each keeping 0 To 4.
        Dim r = Run("place c Component_Construct2DInterval", "set c.0 0 To 2", "set c.1 0 To 4",
                    "place cn Component_Construct2DInterval_Numeric", "set cn.1 3",
                    "place dv Component_Divide2DInterval", "wire c.0 dv.0", "set dv.1 2", "set dv.2 1",
                    "place dc Component_Deconstruct2DInterval", "wire cn.0 dc.0",
                    "place dn Component_Deconstruct2DInterval_Numeric", "wire c.0 dn.0",
                    "place b Component_NumericBounds2D", "set b.0 {1,5,0} | {3,-2,0}")
        Assert.Equal({"0 To 2, 0 To 4"}, r.Out("c", 0))
        ' Only input 1 of the numeric constructor is set, to 3, so the first direction becomes 0
        ' To 3 and the second keeps 0 To 1.
        Assert.Equal({"0 To 3, 0 To 1"}, r.Out("cn", 0))
        Assert.Equal({"0 To 1, 0 To 4", "1 To 2, 0 To 4"}, r.Out("dv", 0))
        Assert.Equal({"0 To 3", "0 To 1"}, {r.Out("dc", 0)(0), r.Out("dc", 1)(0)})
        ' The numeric deconstruct puts the four bounds on four outputs: 0, 2, 0 and 4.
        Assert.Equal({"0", "2", "0", "4"}, Enumerable.Range(0, 4).Select(Function(i) r.Out("dn", i)(0)).ToArray())
        ' The bounds of the two points run from 1 to 3 in x and from -2 to 5 in y.
        Assert.Equal({"1 To 3, -2 To 5"}, r.Out("b", 0))
    End Sub

    <Fact>
    Public Sub ObsoleteRemapsAndUpgrade()
        ' With no source domain set, the obsolete remap uses the span of its inputs, 2 To 6, so
        ' 2,4,6 map to 0, 0.5 and 1.
        Dim r = Run("place o Component_RemapNumbers_OBSOLETE", "set o.0 2 | 4 | 6", "set o.2 0 To 1",
                    "place o2 Component_RemapNumbers_OBSOLETE_AS_WELL", "set o2.0 5", "set o2.1 0 To 10", "set o2.2 0 To 2")
        Assert.Equal({"0", "0.5", "1"}, r.Out("o", 0))
        Assert.Equal({"0", "5", "10"}, r.Do("set o.2 0 To 10").Out("o", 0))
        ' 5 taken from 0 To 10 onto 0 To 2 is 1.
        Assert.Equal({"1"}, r.Out("o2", 0))
        ' The upgraded component is stored under the same id; 20 then remaps to 4 on output 0 and
        ' is held at 2 on output 1.
        Dim up = DirectCast(New MathComponents.DomainComponents.RemapNumberUpgrader().Upgrade(r("o2"), r.Host.Document), IGH_Component)
        r.Host.Objects("o2") = up
        r.Do("set o2.0 20")
        Assert.Equal({"4"}, r.Out("o2", 0))
        Assert.Equal({"2"}, r.Out("o2", 1))
    End Sub
#End Region

#Region "Logic, merge and time"
    <Fact>
    Public Sub BooleanGates()
        Dim r = Run("place na Component_NandGate", "set na.0 true", "set na.1 true",
                    "place no Component_NorGate", "set no.0 false", "set no.1 false",
                    "place x Component_XnorGate", "set x.0 true", "set x.1 false",
                    "place v Component_BooleanMajorityVote", "set v.0 true", "set v.1 false", "set v.2 true")
        ' Each gate is checked once here and again after its inputs change; the majority vote
        ' needs two of its three inputs true.
        Assert.Equal({"False", "True", "False", "True"}, {r.Out("na", 0)(0), r.Out("no", 0)(0), r.Out("x", 0)(0), r.Out("v", 0)(0)})
        r.Do("set na.1 false", "set no.1 true", "set x.1 true", "set v.2 false")
        Assert.Equal({"True", "False", "True", "False"}, {r.Out("na", 0)(0), r.Out("no", 0)(0), r.Out("x", 0)(0), r.Out("v", 0)(0)})
    End Sub

    <Fact>
    Public Sub MergeAndEntwineTrees()
        Dim r = Run("place m Component_MergeVariable", "set m.0 a | b", "set m.1 c",
                    "place m2 Component_Merge2", "set m2.0 a", "set m2.1 b",
                    "place m3 Component_Merge3", "set m3.2 z",
                    "place mn Component_MergeN", "insert mn input", "set mn.2 c", "set mn.0 a",
                    "place e Component_Entwine", "set e.0 a", "set e.2 b | c")
        ' Variable merge has three inputs here, one of them unset, and appends the data in input
        ' order.
        Assert.Equal(3, r("m").Params.Input.Count)
        Assert.Equal({"a", "b", "c"}, r.Out("m", 0))
        Assert.Equal({"a", "b"}, r.Out("m2", 0))
        Assert.Equal({"z"}, r.Out("m3", 0))
        ' Only inputs 0 and 2 of mn are set, so their items are merged in order, and the inserted
        ' input is named after its index.
        Assert.Equal({"a", "c"}, r.Out("mn", 0))
        Assert.Equal("2", r("mn").Params.Input(2).NickName)
        ' Entwine puts each input into its own branch {0;i}, leaving an empty branch for the unset
        ' input 1.
        Assert.Equal({"{0;0}=a", "{0;1}=", "{0;2}=b,c"}, Branches(r, "e", 0))
        r.Do("menu e 摊平输入(&F)")
        ' After the menu option each input's data moves to {i;0} and empty inputs get no branch at
        ' all.
        Assert.Equal({"{0;0}=a", "{2;0}=b,c"}, Branches(r, "e", 0))
        r.Do("copy e2 e", "set e2.1 q")
        ' The copy keeps the option but not the typed data, so only input 1 of the copy
        ' contributes.
        Assert.Equal({"{1;0}=q"}, Branches(r, "e2", 0))
    End Sub

    <Fact>
    Public Sub CreateAndDeconstructDates()
        ' The date inputs run year, month, day, hour, minute and second, and the chosen day exists
        ' only in a leap year.
        Dim r = Run("place c Component_CreateDate", "set c.0 2020", "set c.1 2", "set c.2 29", "set c.3 10", "set c.4 30", "set c.5 15",
                    "place d Component_DeconstructDate", "wire c.0 d.0",
                    "place t Component_CreateTime", "set t.0 1", "set t.1 30", "set t.2 0",
                    "place st Component_CreateSmoothTime", "set st.0 0", "set st.1 1.5", "set st.2 0", "set st.3 0",
                    "place cd Component_CombineDateTime", "wire c.0 cd.0", "wire t.0 cd.1")
        Assert.Equal({"2020-02-29 10:30:15"}, r.Out("c", 0))
        Assert.Equal({"2020", "2", "29", "10", "30", "15"}, Enumerable.Range(0, 6).Select(Function(i) r.Out("d", i)(0)).ToArray())
        Assert.Equal({"01:30:00"}, r.Out("t", 0))
        Assert.Equal({"01:30:00"}, r.Out("st", 0))
        ' Combining keeps the date part of input 0 and takes the time of day from input 1.
        Assert.Equal({"2020-02-29 01:30:00"}, r.Out("cd", 0))
        r.Do("set c.0 2019")
        ' Changing the year makes that day invalid, which is an error; a month without 31 days and
        ' a month above 12 are errors as well.
        Assert.Contains("2019不是一个闰年。", Errors(r, "c"))
        r.Do("set c.1 4", "set c.2 31")
        Assert.Contains("4月份没有31天", Errors(r, "c"))
        r.Do("set c.1 13")
        Assert.Contains("月份数必须在1到12之间", Errors(r, "c"))
        r.Do("set t.0 -2")
        ' A negative hour giving a negative total time is an error and leaves a single null item.
        Assert.Contains("时分秒的全局数值必须添加到一个正的时间", Errors(r, "t"))
        Assert.Equal(New String() {Nothing}, r.Out("t", 0))
    End Sub

    <Fact>
    Public Sub InterpolateAndRangeOfTimes()
        Dim r = Run("place a Component_CreateTime", "set a.0 1", "set a.1 0", "set a.2 0",
                    "place b Component_CreateTime", "set b.0 3", "set b.1 0", "set b.2 0",
                    "place i Component_InterpolateDate", "wire a.0 i.0", "wire b.0 i.1", "set i.2 0.25",
                    "place g Component_DateRange", "wire a.0 g.0", "wire b.0 g.1", "set g.2 3",
                    "place c Component_CreateDate", "set c.0 2020", "set c.1 1", "set c.2 1",
                    "place n Component_InterpolateDate", "wire c.0 n.0", "wire b.0 n.1", "set n.2 0.5")
        ' Between one and three hours, a quarter of the way is 1:30, and a range of 3 gives both
        ' ends and the middle.
        Assert.Equal({"01:30:00"}, r.Out("i", 0))
        Assert.Equal({"01:00:00", "02:00:00", "03:00:00"}, r.Out("g", 0))
        ' A full date cannot be interpolated with a pure time.
        Assert.Contains("插值要求A和B都是纯粹的时间", Errors(r, "n"))
        r.Do("set g.2 1")
        ' A range needs at least two values.
        Assert.Contains("总数必须至少为2", Errors(r, "g"))
    End Sub

    <Fact>
    Public Sub InterpolateAndRangeOfDateTimes()
        Dim r = Run("place i Component_InterpolateDate", "set i.0 2020-01-01 00:00:00", "set i.1 2020-01-03 00:00:00", "set i.2 0.25",
                    "place g Component_DateRange", "set g.0 2020-01-01 00:00:00", "set g.1 2020-01-02 00:00:00", "set g.2 3")
        ' With full date-times the whole span counts: a quarter of two days is twelve hours, and a
        ' range of 3 over one day steps by twelve hours.
        Assert.Equal({"2020-01-01 12:00:00"}, r.Out("i", 0))
        Assert.Equal({"2020-01-01 00:00:00", "2020-01-01 12:00:00", "2020-01-02 00:00:00"}, r.Out("g", 0))
    End Sub

    <Fact>
    Public Sub ExoticCalendarsAndCalendarObject()
        Dim r = Run("place x Component_CreateDateExotic", "set x.0 5780", "set x.1 6", "set x.2 4", "menu x 希伯来历(&H)")
        ' The year, month and day are read in the calendar chosen from the menu, the output is
        ' shown in the default calendar, and the copy keeps the chosen calendar.
        Assert.Equal({"2020-02-29"}, r.Out("x", 0))
        r.Do("copy x2 x", "set x2.0 5780", "set x2.1 6", "set x2.2 4")
        Assert.Equal({"2020-02-29"}, r.Out("x2", 0))
        r.Do("menu x 公历(&G)", "set x.1 13")
        ' Back in the default calendar, month 13 is an error.
        Assert.NotEmpty(Errors(r, "x"))
        r.Do("place cal CalendarObject")
        ' The calendar object takes its date from an init code, and the copy keeps that value.
        DirectCast(r.Host.Objects("cal"), IGH_InitCodeAware).SetInitCode("2021-03-04")
        r.Do("copy cal2 cal")
        Assert.Equal("2021-03-04", DirectCast(r.Host.Objects("cal2"), IGH_Param).VolatileData.AllData(False).Single().ToString())
        ' March 2021 starts on a Monday: cells of 20 under a title row, Monday the 15th in the third week
        r.Do("click cal2 30,70", "click cal2 30,10", "click cal2 10,30")
        Assert.Equal("2021-03-15", DirectCast(r.Host.Objects("cal2"), IGH_Param).VolatileData.AllData(False).Single().ToString())
    End Sub
#End Region

#Region "Hidden components, upgrades and init codes"
    <Fact>
    Public Sub ObsoleteListComponentsStillRun()
        ' Obsolete list components must still solve; the last menu choice turns on null insertion
        ' for the obsolete weave.
        Dim r = Run("place s Component_BooleanDataSplit_OBSOLETE", "set s.0 a | b", "set s.1 true",
                    "place s2 Component_BooleanDataSplit_OBSOLETE_AS_WELL", "set s2.0 a | b", "set s2.1 true | false",
                    "place ci Component_CullIndex_OBSOLETE", "set ci.0 a | b | c", "set ci.1 0",
                    "place dup Component_DuplicateData_OBSOLETE", "set dup.0 a | b", "set dup.1 2",
                    "place nu Component_IsNullOrInvalid_OBSOLETE", "set nu.0 a",
                    "place l1 Component_ListItem_OBSOLETE", "set l1.0 a | b | c", "set l1.1 1",
                    "place l2 Component_ListItem_OBSOLETE_ASWELL", "set l2.0 a | b | c", "set l2.1 -1",
                    "place so Component_SortList_OBSOLETE", "set so.0 2 | 1", "set so.1 b | a",
                    "place s3 Component_SortList_OBSOLETE2", "set s3.0 2 | 1", "set s3.1 b | a", "insert s3 input", "set s3.2 y | x",
                    "place w Component_Weave_OBSOLETE", "set w.0 0 | 1", "set w.1 a | b", "set w.2 1", "menu w 插入空值(&I)")
        ' an item output set again in one solve keeps the last value
        Assert.Equal({"b"}, r.Out("s", 1))
        ' The second version sends each item by its own boolean to output 0 or 1, leaving a null
        ' in the other.
        Assert.Equal({"a", Nothing}, r.Out("s2", 0))
        Assert.Equal({Nothing, "b"}, r.Out("s2", 1))
        ' Cull index 0 removes a.
        Assert.Equal({"b", "c"}, r.Out("ci", 0))
        Assert.Equal({"b"}, r.Out("dup", 0))
        Assert.Equal({"False"}, r.Out("nu", 0))
        Assert.Equal({"b"}, r.Out("l1", 0))
        ' Index -1 without wrapping gives a warning; once input 2 is true it wraps to c.
        Assert.Contains("提供的索引太小，无可能的解", Warnings(r, "l2"))
        Assert.Equal({"a", "b"}, r.Out("so", 1))
        Assert.Equal({"x", "y"}, r.Out("s3", 2))
        ' Input 2 holds one item, so the second round of pattern 0,1 gives b followed by a null.
        Assert.Equal({"a", "1", "b", Nothing}, r.Out("w", 0))
        r.Do("set dup.1 -1", "set l2.2 true")
        ' A negative copy count is a warning in the obsolete duplicate as well.
        Assert.Contains("Cannot make a negative number of copies.", Warnings(r, "dup"))
        Assert.Equal({"c"}, r.Out("l2", 0))
    End Sub

    <Fact>
    Public Sub UpgradersSwapInTheNewComponents()
        Dim r = Run("place nu Component_IsNullOrInvalid_OBSOLETE", "set nu.0 a",
                    "place w Component_Weave_OBSOLETE", "set w.0 0 | 1", "set w.1 a", "set w.2 b",
                    "place l Component_ListItem_OBSOLETE_ASWELL", "set l.0 a | b", "set l.1 1",
                    "place s Component_SortList_OBSOLETE", "set s.0 2 | 1", "set s.1 b | a")
        ' Each upgrader names the component GUID it replaces and the one it produces; the loop
        ' checks both and stores the new component under the same id.
        Dim upgrades As IGH_UpgradeObject() = {New Upgrade_NullInvalidComponent(), New Upgrade_WeaveComponent(), New Upgrader_ListItem(), New Upgrade_SortList()}
        Dim ids = {"nu", "w", "l", "s"}
        For i = 0 To ids.Length - 1
            Assert.Equal(upgrades(i).UpgradeFrom, r(ids(i)).ComponentGuid)
            Dim swapped = DirectCast(upgrades(i).Upgrade(r(ids(i)), r.Host.Document), IGH_Component)
            Assert.Equal(upgrades(i).UpgradeTo, swapped.ComponentGuid)
            r.Host.Objects(ids(i)) = swapped
        Next
        ' Setting nu.0 again forces a fresh solve, while the other swapped components give their
        ' asserted outputs without new input.
        r.Do("set nu.0 b")
        Assert.Equal({"False", "False", ""}, {r.Out("nu", 0)(0), r.Out("nu", 1)(0), r.Out("nu", 2)(0)})
        Assert.Equal({"a", "b"}, r.Out("w", 0))
        Assert.Equal({"b"}, r.Out("l", 0))
        Assert.Equal({"1", "2"}, r.Out("s", 0))
        ' Both sort-list upgraders lead to the same new component.
        Assert.Equal(New Upgrade_SortList().UpgradeTo, New Upgrade_SortList2().UpgradeTo)
    End Sub

    <Fact>
    Public Sub InitCodesAndNowMenus()
        Dim r = Run("place sh Component_ShiftList", "set sh.0 a | b | c",
                    "place cc Component_Concatenate", "set cc.0 a",
                    "place t Component_CreateTime", "place c Component_CreateDate")
        ' Init codes set the shift offset to 2 and the second text; the components are expired so
        ' that they solve again with those values.
        DirectCast(r("sh"), IGH_InitCodeAware).SetInitCode("2")
        DirectCast(r("cc"), IGH_InitCodeAware).SetInitCode("b")
        r("sh").ExpireSolution(False)
        r("cc").ExpireSolution(False)
        ' These menu items read the clock, so the date and hour are checked against Date.Now.
        r.Do("menu t 设为当前时间(&S)", "menu c 设为当前日期(&S)")
        Assert.Equal({"c", "a", "b"}, r.Out("sh", 0))
        Assert.Equal({"ab"}, r.Out("cc", 0))
        Assert.Equal(Date.Now.ToString("yyyy-MM-dd"), r.Out("c", 0)(0).Substring(0, 10))
        Assert.Equal(Date.Now.Hour, Integer.Parse(r.Out("t", 0)(0).Substring(0, 2)))
    End Sub
#End Region
End Class
