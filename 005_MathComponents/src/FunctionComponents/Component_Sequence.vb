' Generates a numeric sequence from a recurrence written in bracket notation, such as "[N-1] +
' [N-2]" for Fibonacci. ParseNotation first merges "]+...+[" and "]*...*[" joins into marker
' tokens, then turns each bracketed term into a Range and rewrites it in canonical form.
' SolveInstance then repeatedly substitutes each distinct Range's current value into that
' template. It evaluates the result with the Grasshopper expression parser and appends it, until
' the list reaches the requested length. Offsets count back from the end of the list built so far,
' and terms before its start read as zero.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions
Imports Rhino.Geometry

Namespace FunctionComponents
Public Class Component_Sequence : Inherits GH_Component

  ''' <summary>
  ''' Marker that frames the SUM or PRODUCT keyword inside a merged range; for example,
  ''' "[N-1]+...+[N-3]" becomes "[N-1#SUM#N-3]".
  ''' </summary>
  Private Const PartialMarker As Char = "#"c
  Private Const PartialSum As String = "SUM"
  Private Const PartialProduct As String = "PRODUCT"

  Public Sub New()
    MyBase.New("序列", "Seq", "生成一序列数值", "集合", "序列")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)

    pManager.AddTextParameter("表示法", "N", "序列表示法", GH_ParamAccess.item, "[N-1] + [N-2]")
    pManager.AddIntegerParameter("长度", "L", "最终的序列长度", GH_ParamAccess.item, 20)
    pManager.AddNumberParameter("初始", "I", "序列中的初始值们", GH_ParamAccess.list, New Double() {1, 1})
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddNumberParameter("序列", "S", "序列", GH_ParamAccess.list)
  End Sub
  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.NumberSequence_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{E9B2D2A6-0377-4C1C-A89E-B3F219A95B4D}")
    End Get
  End Property

  Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)

    Dim notation As String = Nothing
    Dim sequenceLength As Integer = 0
    Dim initialValues As New List(Of Double)

    If Not access.GetData(0, notation) Then Return
    If Not access.GetData(1, sequenceLength) Then Return
    If Not access.GetDataList(2, initialValues) Then Return

    If String.IsNullOrWhiteSpace(notation) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "表示法不能为空")
      Return
    End If

    '过滤
    If sequenceLength <= 0 Then Return
    ' If the initial list is already long enough, it is truncated to the requested length and no
    ' expression is evaluated; for example, length 1 with initial values {1,1} gives {1}.
    If initialValues.Count = 0 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "初始序列不能为空")
      Return
    ElseIf initialValues.Count >= sequenceLength Then
      access.SetDataList(0, initialValues.GetRange(0, sequenceLength))
      Return
    End If

    '解析序列表达式
    Dim ranges As Range() = Nothing
    Dim parsed As String = ""

    ' ranges is filled by reference with each distinct term. The canonical template is also shown
    ' as a remark. Parse errors are thrown as InvalidOperationException from here.
    parsed = ParseNotation(notation, ranges)
    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, parsed)
    ' On entry the count is below the length, and each pass adds exactly one value, so the loop
    ' stops exactly at the requested length.
    While initialValues.Count <> sequenceLength
      Dim entry As String = parsed
      For Each rangeItem In ranges
        ' Each canonical term text is replaced by its value, formatted with "R" to keep full
        ' precision. With {1,1,2}, "[N-1] + [N-2]" becomes "2 + 1".
        entry = entry.Replace(rangeItem.ToString(), ComputeSequenceRange(initialValues, rangeItem).ToString("R"))
      Next

      Dim nextValue As Double = 0
      Dim wrapper As GH_Variant = GH_Convert.ParseExpression(entry, False)
      ' If the expression does not evaluate to a number, 0 is appended, so the loop still
      ' advances.
      If wrapper IsNot Nothing AndAlso wrapper.IsNumeric Then
        nextValue = wrapper._Double
      End If
      initialValues.Add(nextValue)
    End While
    access.SetDataList(0, initialValues)
  End Sub

#Region "Parsing"
  ''' <summary>
  ''' Index yields the current count, which is the zero-based position of the term being generated.
  ''' Offset reads one earlier term. TotalSum adds every term. Partial ranges walk the offsets from
  ''' Index0 to Index1.
  ''' </summary>
  Private Function ComputeSequenceRange(sequence As List(Of Double), sequenceRange As Range) As Double

    Dim computedValue As Double = 0
    Dim seqCount As Integer = sequence.Count

    Select Case sequenceRange.Type
      Case RangeType.Index
        computedValue = seqCount
      Case RangeType.Offset
        computedValue = ComputeSequenceValue(sequence, sequenceRange.Index0)
      Case RangeType.TotalSum
        For Each element In sequence
          computedValue += element
        Next
      Case RangeType.PartialSum, RangeType.PartialProduct
        If sequenceRange.Type = RangeType.PartialProduct Then
          computedValue = 1
        End If

        For i As Integer = sequenceRange.Index0 To sequenceRange.Index1
          ' Offset i maps to list position Count - i. With Count 5, offsets 1..3 read positions 4,
          ' 3 and 2. The walk stops at the first negative position; a product over no terms stays
          ' 1.
          Dim seqIndex As Integer = seqCount - i
          If seqIndex < 0 Then Exit For
          If sequenceRange.Type = RangeType.PartialSum Then
            computedValue += sequence(seqIndex)
          Else
            computedValue *= sequence(seqIndex)
          End If
        Next
    End Select

    Return computedValue
  End Function
  Private Function ComputeSequenceValue(sequence As List(Of Double), offset As Integer) As Double
    '获取终点
    Dim count As Integer = sequence.Count
    ' Offset 1 is the last element. An offset that reaches past the start reads 0; for example,
    ' [N-3] with Count 2 gives position -1, and so 0.
    Dim index As Integer = count - offset
    If index < 0 Then
      Return 0.0
    Else
      Return sequence.Item(index)
    End If
  End Function
  ''' <summary>
  ''' Scans each gap from a "]" to the next "[". With spaces removed, "]+...+[" or "]+…+[" collapses
  ''' to "#SUM#", and the "*" forms collapse to "#PRODUCT#". This merges the two bracketed terms
  ''' into one. Any other gap, such as "] + [", is left as it is, and the scan moves past that "]".
  ''' </summary>
  Private Function ReplaceRangeNotation(notation As String) As String

    Dim cursor As Integer = 0
    Do
      cursor = notation.IndexOf("]"c, cursor)
      If cursor < 0 Then Exit Do
      ' nextIndex is not greater than cursor only when IndexOf finds no "[" and returns -1.
      Dim nextIndex As Integer = notation.IndexOf("["c, cursor + 1)
      If nextIndex <= cursor Then Exit Do

      Dim segment As String = notation.Substring(cursor, nextIndex - cursor + 1)
      segment = segment.Replace(" ", String.Empty) '去掉空格

      '分割
      If String.Equals(segment, "]+...+[") OrElse String.Equals(segment, "]+…+[") Then
        segment = PartialMarker & PartialSum & PartialMarker
      ElseIf String.Equals(segment, "]*...*[") OrElse String.Equals(segment, "]*…*[") Then
        segment = PartialMarker & PartialProduct & PartialMarker
      Else
        cursor += 1
        Continue Do
      End If
      '替换
      notation = notation.Remove(cursor, nextIndex - cursor + 1)
      notation = notation.Insert(cursor, segment)
      ' The cursor skips past the inserted marker. The next search then finds the "]" that closes
      ' the merged term.
      cursor += segment.Length
    Loop
    Return notation
  End Function

  ''' <summary>
  ''' 解析序列表达式，提供了用于计算序列每一项的范本。
  ''' </summary>
  ''' <param name="notation">例如-输入序列表达式。即用于生成斐波那契数的术语:\r\n N-1 + N-2</param>
  ''' <param name="ranges">在序列中，引用元素的虚拟名称，能够用于供求和。</param>
  ''' <returns>返回一个已修改的表达式。  该表达是将会被逐一解决的，直到该序列达到所需的长度。</returns>
  Private Function ParseNotation(notation As String, ByRef ranges As Range()) As String

    '验证序列表达式
    notation = ReplaceRangeNotation(notation)

    ' Each "[...]" is replaced in place by its Range's canonical text. The cursor skips past the
    ' replacement, so the brackets just inserted are not scanned again.
    Dim cursor As Integer = 0
    ' Range's Equals and GetHashCode keep one entry per distinct term. In "[N-1]*[N-1]" both
    ' occurrences share one Range, and a single String.Replace substitutes both.
    Dim rangeSet As New HashSet(Of Range)
    Do
      cursor = notation.IndexOf("["c, cursor)
      If cursor < 0 Then Exit Do

      Dim nextIndex As Integer = notation.IndexOf("]"c, cursor + 1)
      If nextIndex <= cursor Then
        '缺少方括号
        Throw New InvalidOperationException("序列表示法解析器遇到了无法匹配的[括号。")
      End If

      Dim currentRange As Range = Nothing

      '取出括号内的key
      Dim token As String = notation.Substring(cursor + 1, nextIndex - cursor - 1).ToUpperInvariant()
      token = token.Replace(" ", String.Empty)  'Strip spaces.
      If token.Length = 0 Then
        Throw New InvalidOperationException("序号表示法解析器遇到空序列说明符[ ]。")
      End If

      '创建Range
      If String.Equals(token, "INDEX", StringComparison.Ordinal) Then
        currentRange = Range.CreateIndex()
      ElseIf String.Equals(token, "TOTAL", StringComparison.Ordinal) Then
        currentRange = Range.CreateTotalSum()
      Else
        '  N-1+...+N-3
        If token Like "*N*[#]*[#]*N*" Then
          Dim tokens As String() = token.Split(PartialMarker)
          ' A token that does not split into three parts falls through to ParseOffset. That fails,
          ' and the "cannot parse" exception is thrown.
          If tokens.Length = 3 Then
            Dim index0 As Integer = ParseOffset(tokens(0))
            Dim index1 As Integer = ParseOffset(tokens(2))
            If index0 <= 0 Then
              Throw New InvalidOperationException("序列表示法解析器遇到正向序列说明符:" & tokens(0))
            End If
            If index1 <= 0 Then
              Throw New InvalidOperationException("序列表示法解析器遇到正向序列说明符:" & tokens(2))
            End If

            If String.Equals(tokens(1), PartialSum, StringComparison.OrdinalIgnoreCase) Then
              currentRange = Range.CreatePartialSum(index0, index1)
            ElseIf String.Equals(tokens(1), PartialProduct, StringComparison.OrdinalIgnoreCase) Then
              currentRange = Range.CreatePartialProduct(index0, index1)
            Else
              Throw New InvalidOperationException("序列表示法解析器遇到无效的范围说明符:" & token)
            End If
          End If
        End If

        ' For a merged token, ParseOffset returns -1 because the text after "N-" is not an
        ' integer, so the partial range built above is kept. "N-2" gives an Offset of 2. "N-0"
        ' leaves currentRange as Nothing.
        Dim index As Integer = ParseOffset(token)
        If index > 0 Then
          currentRange = Range.CreateOffset(index)
        End If
      End If

      If currentRange Is Nothing Then
        Throw New InvalidOperationException("序列表示法解析器无法正确解析：" & token)
      End If

      rangeSet.Add(currentRange)

      '替换表达式
      Dim replaceToken As String = currentRange.ToString()
      notation = notation.Remove(cursor, nextIndex - cursor + 1)
      notation = notation.Insert(cursor, replaceToken)
      cursor += replaceToken.Length
    Loop

    '把当前范围输出到数组.
    ranges = rangeSet.ToArray()

    '生成
    Return notation
  End Function
  ''' <summary>
  ''' Returns X for "N-X" when X parses as an integer, and -1 otherwise. "N-0" gives 0 and "N--2"
  ''' gives -2, and the callers' greater-than-zero checks reject both.
  ''' </summary>
  Private Function ParseOffset(segment As String) As Integer
    '如果是"N-X"  , X会被提取出来
    If segment Like "N-*" Then
      Dim value As Integer = 0
      If Integer.TryParse(segment.Substring(2), value) Then
        Return value
      End If
    End If
    Return -1
  End Function

  Private Enum RangeType
    Offset
    Index
    PartialSum
    PartialProduct
    TotalSum
  End Enum

  ''' <summary>
  ''' Immutable description of one bracketed term. Equality compares Type, Index0 and Index1.
  ''' ToString gives the canonical text, used both in the template and as the search key during
  ''' substitution.
  ''' </summary>
  Private Class Range : Implements IEquatable(Of Range)

    Public ReadOnly Property Type As RangeType
    Public ReadOnly Property Index0 As Integer
    Public ReadOnly Property Index1 As Integer

    Private Sub New(kind As RangeType, firstIndex As Integer, lastIndex As Integer)
      _Type = kind
      _Index0 = firstIndex
      _Index1 = lastIndex
      ' The hash is precomputed from the same three fields that Equals compares, keeping HashSet
      ' lookups consistent with equality.
      _hash = String.Format("{0}:{1}:{2}", kind, firstIndex, Index1()).GetHashCode()
    End Sub


    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      Dim other As Range = TryCast(obj, Range)
      If other Is Nothing Then Return False

      Return Equals(other)
    End Function

    Public Overloads Function Equals(other As Range) As Boolean Implements IEquatable(Of Range).Equals
      If Not Type = other.Type Then Return False
      If Not Index0 = other.Index0 Then Return False
      If Not Index1 = other.Index1 Then Return False

      Return True
    End Function
    Private ReadOnly _hash As Integer
    Public Overloads Overrides Function GetHashCode() As Integer
      Return _hash
    End Function

    Public Overloads Overrides Function ToString() As String
      Select Case Type
        Case RangeType.Index
          Return "[index]"
        Case RangeType.TotalSum
          Return "[total]"
        Case RangeType.Offset
          Return String.Format("[N-{0}]", Index0)
        Case RangeType.PartialSum
          ' Partial ranges use the single ellipsis character. Template and substitution share this
          ' text, so the replacement key always matches.
          Return String.Format("[N-{0}+…+N-{1}]", Index0, Index1)
        Case RangeType.PartialProduct
          Return String.Format("[N-{0}*…*N-{1}]", Index0, Index1)
      End Select

      Throw New InvalidCastException("无法识别的范围类型:" & Type.ToString())
    End Function

    Public Shared Function CreateOffset(offset As Integer) As Range
      ' An Offset stores its value in both indices, so two offsets are equal exactly when their
      ' values match.
      Return New Range(RangeType.Offset, offset, offset)
    End Function

    Public Shared Function CreateIndex() As Range
      Return New Range(RangeType.Index, 0, 0)
    End Function

    Public Shared Function CreateTotalSum() As Range
      Return New Range(RangeType.TotalSum, 0, 0)
    End Function

    Public Shared Function CreatePartialSum(firstOffset As Integer, lastOffset As Integer) As Range
      ' The bounds are stored in order, so "[N-3]+...+[N-1]" and "[N-1]+...+[N-3]" give the same
      ' range, with Index0 1 and Index1 3.
      Return New Range(RangeType.PartialSum, Math.Min(firstOffset, lastOffset), Math.Max(firstOffset, lastOffset))
    End Function

    Public Shared Function CreatePartialProduct(firstOffset As Integer, lastOffset As Integer) As Range
      Return New Range(RangeType.PartialProduct, Math.Min(firstOffset, lastOffset), Math.Max(firstOffset, lastOffset))
    End Function

  End Class
#End Region

End Class
End Namespace
