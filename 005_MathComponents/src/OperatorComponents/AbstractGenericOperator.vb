' Defines a base Grasshopper component for binary operators with two operands, A and B, and one
' output. SolveInstance reads both operands as quick-cast values. Any text operand is first
' evaluated as an expression. The pair of operand types then selects one of fourteen overridable
' functions, and that function's return value becomes the output. Each base function only reports
' an error and returns Nothing, so a subclass supports a type pair by overriding its function.
' Subclasses must register both inputs themselves, because the base registers none.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports GH_Expressions = Grasshopper.Kernel.Expressions

Namespace OperatorComponents
''' <summary>
''' Implementing IGH_InitCodeAware lets Grasshopper pass init code in through SetInitCode. The
''' dispatch code assumes input 0 holds the first operand and input 1 the second.
''' </summary>
Public MustInherit Class AbstractGenericOperator
    Inherits GH_Component
    Implements IGH_InitCodeAware

#Region "Constructors"
    ''' <summary>
    ''' Puts the component under the fixed category and subcategory strings given here. The
    ''' five-argument overload lets a subclass choose its own.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal abbreviation As String, ByVal description As String)
        MyBase.New(name, abbreviation, description, "数学", "运算符")
    End Sub
    Protected Sub New(ByVal name As String, ByVal abbreviation As String, ByVal description As String, ByVal category As String, ByVal subcategory As String)
        MyBase.New(name, abbreviation, description, category, subcategory)
    End Sub
#End Region

#Region "Explicit initialization code"
    ''' <summary>
    ''' The code goes only to the input at index 1, the second operand, so input 0 keeps whatever it
    ''' holds.
    ''' </summary>
    Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
        AssignInitCodeToInputParameter(1, code)
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Output index 0 is the only output, and every SetData call in SolveInstance writes to it.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", Name & "的结果", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim A, B As IGH_QuickCast

        ' If either operand cannot be read, the method returns with no output and adds no message
        ' of its own.
        If Not DA.GetData(0, A) Then
            Return
        End If
        If Not DA.GetData(1, B) Then
            Return
        End If

        ' Text such as "2+3" is replaced by the value the expression parser gives for it, and that
        ' new value decides the dispatch below. If the text cannot be turned into a supported
        ' value, an error is reported and nothing is output.
        If A.QC_Type = GH_QuickCastType.text Then
            A = StringToQC(A.QC_Text())
            If A Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "文本无法被作为表达式进行求值")
                Exit Sub
            End If
        End If
        If B.QC_Type = GH_QuickCastType.text Then
            B = StringToQC(B.QC_Text())
            If B Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "文本无法被作为表达式进行求值")
                Exit Sub
            End If
        End If

        ' Each outer case is A's type and each inner case is B's type. Booleans are read with
        ' QC_Int, so the bool and int rows match. A type with no case here matches nothing and
        ' sets no output.
        Select Case A.QC_Type
            Case GH_QuickCastType.bool
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        ' A bool or int paired with a bool or int is handled by IntInt, so
                        ' overflow handling is left to the override.
                        DA.SetData(0, IntInt(A.QC_Int(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, IntInt(A.QC_Int(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        ' Once B is a double, both operands are read with QC_Num, so the integer
                        ' side is widened and NumNum handles the pair.
                        DA.SetData(0, NumNum(A.QC_Num(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        ' A complex operand on either side promotes both operands to complex
                        ' through QC_Complex.
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.pt
                        ' The integer from QC_Int widens to the Double parameter of NumPt, so
                        ' integer and double scalars share one handler.
                        DA.SetData(0, NumPt(A.QC_Int(), B.QC_Pt()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, NumVec(A.QC_Int(), B.QC_Vec()))
                    Case GH_QuickCastType.col
                        DA.SetData(0, NumCol(A.QC_Int(), B.QC_Col()))
                End Select

            Case GH_QuickCastType.int
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        DA.SetData(0, IntInt(A.QC_Int(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, IntInt(A.QC_Int(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, NumNum(A.QC_Num(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.pt
                        DA.SetData(0, NumPt(A.QC_Int(), B.QC_Pt()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, NumVec(A.QC_Int(), B.QC_Vec()))
                    Case GH_QuickCastType.col
                        DA.SetData(0, NumCol(A.QC_Int(), B.QC_Col()))
                End Select

            Case GH_QuickCastType.num
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        ' B's integer is widened to Double here, so 2.5 with 3 reaches NumNum as
                        ' (2.5, 3.0).
                        DA.SetData(0, NumNum(A.QC_Num(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, NumNum(A.QC_Num(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, NumNum(A.QC_Num(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.pt
                        DA.SetData(0, NumPt(A.QC_Num(), B.QC_Pt()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, NumVec(A.QC_Num(), B.QC_Vec()))
                    Case GH_QuickCastType.col
                        DA.SetData(0, NumCol(A.QC_Num(), B.QC_Col()))
                End Select

            Case GH_QuickCastType.complex
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.complex
                        DA.SetData(0, CpxCpx(A.QC_Complex(), B.QC_Complex()))
                    Case GH_QuickCastType.pt
                        ' No handler exists for a complex number with a point, vector or colour,
                        ' so the error is reported here and the method exits.
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[复数]和[点]")
                        Exit Sub
                    Case GH_QuickCastType.vec
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[复数]和[向量]")
                        Exit Sub
                    Case GH_QuickCastType.col
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[复数]和[色彩]")
                        Exit Sub
                End Select

            Case GH_QuickCastType.pt
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        ' The scalar on the right is passed as a Double, whether it came from a
                        ' bool, an int or a double.
                        DA.SetData(0, PtNum(A.QC_Pt(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, PtNum(A.QC_Pt(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, PtNum(A.QC_Pt(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[点]和[复数]")
                        Exit Sub
                    Case GH_QuickCastType.pt
                        DA.SetData(0, PtPt(A.QC_Pt(), B.QC_Pt()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, PtVec(A.QC_Pt(), B.QC_Vec()))
                    Case GH_QuickCastType.col
                        ' Both operands are read with QC_Col here, so the pair is handled as two
                        ' colours.
                        DA.SetData(0, ColCol(A.QC_Col(), B.QC_Col()))
                End Select

            Case GH_QuickCastType.vec
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        DA.SetData(0, VecNum(A.QC_Vec(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, VecNum(A.QC_Vec(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, VecNum(A.QC_Vec(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[向量]和[复数]")
                        Exit Sub
                    Case GH_QuickCastType.pt
                        DA.SetData(0, VecPt(A.QC_Vec(), B.QC_Pt()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, VecVec(A.QC_Vec(), B.QC_Vec()))
                    Case GH_QuickCastType.col
                        DA.SetData(0, ColCol(A.QC_Col(), B.QC_Col()))
                End Select

            ' In the colour row, every scalar B goes to ColNum, and every point, vector or colour
            ' B goes to ColCol.
            Case GH_QuickCastType.col
                Select Case B.QC_Type
                    Case GH_QuickCastType.bool
                        DA.SetData(0, ColNum(A.QC_Col(), B.QC_Int()))
                    Case GH_QuickCastType.int
                        DA.SetData(0, ColNum(A.QC_Col(), B.QC_Int()))
                    Case GH_QuickCastType.num
                        DA.SetData(0, ColNum(A.QC_Col(), B.QC_Num()))
                    Case GH_QuickCastType.complex
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的[色彩]和[复数]")
                        Exit Sub
                    Case GH_QuickCastType.pt
                        DA.SetData(0, ColCol(A.QC_Col(), B.QC_Col()))
                    Case GH_QuickCastType.vec
                        DA.SetData(0, ColCol(A.QC_Col(), B.QC_Col()))
                    Case GH_QuickCastType.col
                        DA.SetData(0, ColCol(A.QC_Col(), B.QC_Col()))
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Evaluates text as an expression and wraps the result as a Grasshopper value of matching
    ''' kind. It returns Nothing when the parser gives no result or a kind it does not map.
    ''' </summary>
    Friend Shared Function StringToQC(ByVal s As String) As IGH_QuickCast
        Dim parser As New GH_Expressions.GH_ExpressionParser(False)
        ' The text is passed through the syntax writer's RewriteAll before the parser evaluates
        ' it.
        s = GH_Expressions.GH_ExpressionSyntaxWriter.RewriteAll(s)

        Dim result = parser.Evaluate(s)

        If result Is Nothing Then
            Return Nothing
        End If

        ' Booleans, integers, doubles, complex numbers and points keep their kind, each wrapped in
        ' the matching GH_ type.
        Select Case result.Type

            Case GH_Expressions.GH_VariantType.Unset
                Return Nothing

            Case GH_Expressions.GH_VariantType.Bool
                Return New GH_Boolean(result._Bool)

            Case GH_Expressions.GH_VariantType.Int
                Return New GH_Integer(result._Int)

            Case GH_Expressions.GH_VariantType.Double
                Return New GH_Number(result._Double)

            Case GH_Expressions.GH_VariantType.Complex
                Return New GH_ComplexNumber(result._Complex)

            Case GH_Expressions.GH_VariantType.[String]
                ' A string result is evaluated again as an expression, so text that yields text is
                ' resolved recursively.
                Return StringToQC(result._String)

            Case GH_Expressions.GH_VariantType.Point
                Return New GH_Point(result._Point)

            Case GH_Expressions.GH_VariantType.Plane
                ' Only the plane's origin is kept, so a plane result takes part in the operation
                ' as a point.
                Return New GH_Point(result._Plane.Origin)

            Case Else
                ' Unset and any other variant kinds give Nothing, which SolveInstance reports as
                ' an error.
                Return Nothing

        End Select
    End Function

#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Each default handler below adds an error naming the component and the unsupported pair, then
    ''' returns Nothing as the result. Overriding one of them enables that pair.
    ''' </summary>
    Protected Overridable Function CpxCpx(ByVal A As Complex, ByVal B As Complex) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个复数")
        Return Nothing
    End Function

    Protected Overridable Function NumNum(ByVal A As Double, ByVal B As Double) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个数值")
        Return Nothing
    End Function

    Protected Overridable Function IntInt(ByVal A As Integer, ByVal B As Integer) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个整数")
        Return Nothing
    End Function

    Protected Overridable Function PtPt(ByVal A As Point3d, ByVal B As Point3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个点")
        Return Nothing
    End Function

    Protected Overridable Function VecVec(ByVal A As Vector3d, ByVal B As Vector3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个向量")
        Return Nothing
    End Function

    Protected Overridable Function PtVec(ByVal A As Point3d, ByVal B As Vector3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的点和向量")
        Return Nothing
    End Function

    Protected Overridable Function VecPt(ByVal A As Vector3d, ByVal B As Point3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的向量和点")
        Return Nothing
    End Function

    Protected Overridable Function VecNum(ByVal A As Vector3d, ByVal B As Double) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的向量和数值")
        Return Nothing
    End Function

    Protected Overridable Function NumVec(ByVal A As Double, ByVal B As Vector3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的数值和向量")
        Return Nothing
    End Function

    Protected Overridable Function PtNum(ByVal A As Point3d, ByVal B As Double) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的点和数值")
        Return Nothing
    End Function

    Protected Overridable Function NumPt(ByVal A As Double, ByVal B As Point3d) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的数值和点")
        Return Nothing
    End Function

    Protected Overridable Function ColCol(ByVal A As Drawing.Color, ByVal B As Drawing.Color) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的两个色彩")
        Return Nothing
    End Function

    Protected Overridable Function ColNum(ByVal A As Drawing.Color, ByVal B As Double) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的色彩和数值")
        Return Nothing
    End Function

    Protected Overridable Function NumCol(ByVal A As Double, ByVal B As Drawing.Color) As Object
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的数值和色彩")
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Registers no inputs. A subclass must add operands at indices 0 and 1, which SolveInstance
    ''' and SetInitCode both read.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    End Sub
End Class
End Namespace
