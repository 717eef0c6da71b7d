Imports Grasshopper.Kernel

''' <summary>The operators, functions, complex numbers, expressions, matrices and colours of 005_MathComponents, run through the host session.</summary>
Public Class MathOperatorsTests
  ''' <summary>
  ''' Shorthand for the error level; the tests filter messages by it, so warnings and remarks never
  ''' make a test fail.
  ''' </summary>
  Private Const Err As GH_RuntimeMessageLevel = GH_RuntimeMessageLevel.Error

  ''' <summary>Runs script lines split by ';' ("~" stands for the part's root namespace).</summary>
  Private Shared Function Script(lines As String) As HostRun
    ' "~" is replaced before splitting, so rows stay short. Splitting on ';' means no script line
    ' can hold a semicolon, and trimming lets rows put spaces around the separators. Do takes the
    ' whole array at once and returns the run, so callers can read outputs and messages from the
    ' result.
    Return New HostRun().Do(lines.Replace("~", "MathComponents.").Split(";"c).Select(Function(l) l.Trim()).ToArray())
  End Function

  ''' <summary>An expression typed into the editor of a new Expression component "e", with x set.</summary>
  Private Shared Function Expr(expression As String, Optional x As String = "3") As HostRun
    ' The order matters: "answer" queues the text before "open e" shows the editor, and the later
    ' test shows that opening with no queued answer cancels the editor. Setting input 0 last feeds
    ' x after the expression is in place. The default x of 3 is what every ParserEvaluates row is
    ' worked against.
    Return New HostRun().Do("place e MathComponents.ExpressionComponents.Component_Expression", "answer " & expression, "open e", "set e.0 " & x)
  End Function

  ''' <summary>One job a row: the script, then the component, output and items it gives.</summary>
  <Theory>
  <InlineData("place c ~FunctionComponents.Component_Series;set c.0 1;set c.1 2;set c.2 4", 0, "1|3|5|7")>
  <InlineData("place c ~FunctionComponents.Component_Range;set c.0 0 To 10;set c.1 5", 0, "0|2|4|6|8|10")>
  <InlineData("place c ~FunctionComponents.Component_Fibonacci;set c.0 0;set c.1 1;set c.2 5", 0, "0|1|1|2|3")>
  <InlineData("place c ~FunctionComponents.Component_Factorial;set c.0 5", 0, "120")>
  <InlineData("place c ~FunctionComponents.Component_Factorial_OBSOLETE;set c.0 4", 0, "24")>
  <InlineData("place c ~FunctionComponents.Component_Sequence;set c.0 [N-1]+[N-2];set c.1 8;set c.2 1|1", 0, "1|1|2|3|5|8|13|21")>
  <InlineData("place c ~FunctionComponents.Component_CharSequence;set c.0 5", 0, "A|B|C|D|E")>
  <InlineData("place c ~FunctionComponents.Component_Jitter;set c.0 1|2|3|4;set c.1 0", 1, "0|1|2|3")>
  <InlineData("place c ~FunctionComponents.Component_E;set c.0 2", 0, "5.436563657")>
  <InlineData("place c ~FunctionComponents.Component_Pi;set c.0 2", 0, "6.283185307")>
  <InlineData("place c ~FunctionComponents.Component_Phi;set c.0 1", 0, "1.618033989")>
  <InlineData("place c ~FunctionComponents.Component_Epsilon;set c.0 1", 0, "4.940656458E-324")>
  <InlineData("place c ~FunctionComponents.FuncSin;set c.0 0.5", 0, "0.4794255386")>
  <InlineData("place c ~FunctionComponents.FuncCos;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.FuncTan;set c.0 1", 0, "1.557407725")>
  <InlineData("place c ~FunctionComponents.FuncASin;set c.0 1", 0, "1.570796327")>
  <InlineData("place c ~FunctionComponents.FuncACos;set c.0 0", 0, "1.570796327")>
  <InlineData("place c ~FunctionComponents.FuncATan;set c.0 1", 0, "0.7853981634")>
  <InlineData("place c ~FunctionComponents.FuncSecant;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.FuncCosecant;set c.0 1.5707963267948966", 0, "1")>
  <InlineData("place c ~FunctionComponents.FuncCoTangent;set c.0 0.7853981633974483", 0, "1")>
  <InlineData("place c ~FunctionComponents.FuncSinc;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.FuncSquare;set c.0 3", 0, "9")>
  <InlineData("place c ~FunctionComponents.FuncSquare;set c.0 -50000", 0, "2500000000")>
  <InlineData("place c ~FunctionComponents.FuncSquareRoot;set c.0 16", 0, "4")>
  <InlineData("place c ~FunctionComponents.FuncCube;set c.0 2", 0, "8")>
  <InlineData("place c ~FunctionComponents.FuncCube;set c.0 -2000", 0, "-8000000000")>
  <InlineData("place c ~FunctionComponents.FuncCubeRoot;set c.0 27", 0, "3")>
  <InlineData("place c ~FunctionComponents.FuncExponential;set c.0 1", 0, "2.718281828")>
  <InlineData("place c ~FunctionComponents.FuncLog;set c.0 1", 0, "0")>
  <InlineData("place c ~FunctionComponents.FuncLog10;set c.0 1000", 0, "3")>
  <InlineData("place c ~FunctionComponents.Func2Power;set c.0 10", 0, "1024")>
  <InlineData("place c ~FunctionComponents.Func10Power;set c.0 3", 0, "1000")>
  <InlineData("place c ~FunctionComponents.FuncToDegrees;set c.0 3.141592653589793", 0, "180")>
  <InlineData("place c ~FunctionComponents.FuncToRadians;set c.0 180", 0, "3.141592654")>
  <InlineData("place c ~FunctionComponents.OperatorSign;set c.0 -4", 0, "4")>
  <InlineData("place c ~FunctionComponents.OperatorAbsolute;set c.0 -4", 0, "4")>
  <InlineData("place c ~FunctionComponents.FuncOneOverX;set c.0 4", 0, "0.25")>
  <InlineData("place c ~FunctionComponents.Component_Sin_OBSOLETE;set c.0 0", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_Cos_OBSOLETE;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.Component_Tan_OBSOLETE;set c.0 0", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_ASin_OBSOLETE;set c.0 0", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_ACos_OBSOLETE;set c.0 1", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_ATan_OBSOLETE;set c.0 0", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_Sinc_OBSOLETE;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.Component_Log_OBSOLETE;set c.0 100", 0, "2")>
  <InlineData("place c ~FunctionComponents.Component_Ln_OBSOLETE;set c.0 1", 0, "0")>
  <InlineData("place c ~FunctionComponents.Component_EPower_OBSOLETE;set c.0 0", 0, "1")>
  <InlineData("place c ~FunctionComponents.Component_2Power_OBSOLETE;set c.0 3", 0, "8")>
  <InlineData("place c ~FunctionComponents.Component_10Power_OBSOLETE;set c.0 2", 0, "100")>
  <InlineData("place c ~OperatorComponents.Component_Average;set c.0 1|2|3|6", 0, "3")>
  <InlineData("place c ~OperatorComponents.Component_Average_OBSOLETE;set c.0 1|2|4", 1, "2")>
  <InlineData("place c ~OperatorComponents.Component_MassAddition;set c.0 1|2|3|4", 1, "1|3|6|10")>
  <InlineData("place c ~OperatorComponents.Component_MassAddition_OBSOLETE;set c.0 1|2|3|4", 0, "10")>
  <InlineData("place c ~OperatorComponents.Component_MassAddition_OBSOLETE_AS_WELL;set c.0 1|2|3", 1, "1|3|6")>
  <InlineData("place c ~OperatorComponents.Component_MassMultiplication;set c.0 2|3|4", 1, "2|6|24")>
  <InlineData("place c ~OperatorComponents.Component_MassMultiplication_OBSOLETE;set c.0 2|3|4", 0, "24")>
  <InlineData("place c ~OperatorComponents.Component_AdditionSeries;set c.0 25|10|5|1;set c.1 37", 0, "25|10|1|1")>
  <InlineData("place s ~FunctionComponents.Component_Series;set s.0 1;set s.1 3;set s.2 4;place c ~OperatorComponents.Component_RelativeDifferences;wire s c.0", 0, "0|3|3|3")>
  <InlineData("place c ~OperatorComponents.Component_VariableAddition;set c.0 2;set c.1 3", 0, "5")>
  <InlineData("place c ~OperatorComponents.Component_VariableAddition;set c.0 1,2,3;set c.1 1,1,1", 0, "{2, 3, 4}")>
  <InlineData("place c ~OperatorComponents.Component_VariableSubtraction;set c.0 10;set c.1 3.5", 0, "6.5")>
  <InlineData("place c ~OperatorComponents.Component_VariableMultiplication;set c.0 {1,2,3};set c.1 2", 0, "{2, 4, 6}")>
  <InlineData("place c ~OperatorComponents.Operator_Division;set c.0 7;set c.1 2", 0, "3.5")>
  <InlineData("place c ~OperatorComponents.Operator_IntegerDivision;set c.0 7;set c.1 2", 0, "3")>
  <InlineData("place c ~OperatorComponents.Operator_Modulus;set c.0 7;set c.1 3", 0, "1")>
  <InlineData("place c ~OperatorComponents.Operator_Power;set c.0 2;set c.1 10", 0, "1024")>
  <InlineData("place k Param_Colour;set k 255,128,128,128 | 255,200,100,0;place c ~OperatorComponents.Operator_Power;wire k c.0;set c.1 2", 0, "255,64,64,64|255,157,39,0")>
  <InlineData("place c ~OperatorComponents.Operator_Addition_OBSOLETE;set c.0 2;set c.1 2.5", 0, "4.5")>
  <InlineData("place c ~OperatorComponents.Operator_Subtraction_OBSOLETE;set c.0 {1,2,3};set c.1 {1,1,1}", 0, "{0, 1, 2}")>
  <InlineData("place c ~OperatorComponents.Operator_Multiplication_OBSOLETE;set c.0 3;set c.1 4", 0, "12")>
  <InlineData("place c ~OperatorComponents.Component_Summation_OBSOLETE;set c.0 1;set c.1 2", 0, "3")>
  <InlineData("place c ~OperatorComponents.Component_Subtraction_OBSOLETE;set c.0 1;set c.1 2", 0, "-1")>
  <InlineData("place c ~OperatorComponents.Component_Multiplication_OBSOLETE;set c.0 3;set c.1 2", 0, "6")>
  <InlineData("place c ~OperatorComponents.Component_Division_OBSOLETE;set c.0 3;set c.1 2", 0, "1.5")>
  <InlineData("place c ~OperatorComponents.Component_Power_OBSOLETE;set c.0 3;set c.1 2", 0, "9")>
  <InlineData("place c ~OperatorComponents.Component_Max_OBSOLETE;set c.0 3;set c.1 2", 0, "3")>
  <InlineData("place c ~OperatorComponents.Component_Min_OBSOLETE;set c.0 3;set c.1 2", 0, "2")>
  <InlineData("place c ~OperatorComponents.Component_Modulus_OBSOLETE;set c.0 7;set c.1 4", 0, "3")>
  <InlineData("place c ~OperatorComponents.Component_Modulus_OBSOLETE_AS_WELL;set c.0 7.5;set c.1 2", 0, "1.5")>
  <InlineData("place c ~OperatorComponents.Component_EqualTo;set c.0 2;set c.1 2", 1, "False")>
  <InlineData("place c ~OperatorComponents.Component_LargerThan;set c.0 3;set c.1 2", 0, "True")>
  <InlineData("place c ~OperatorComponents.Component_SmallerThan;set c.0 2;set c.1 2", 1, "True")>
  <InlineData("place c ~OperatorComponents.Component_Similarity;set c.0 100;set c.1 105;set c.2 10", 1, "5")>
  <InlineData("place c ~OperatorComponents.Component_NBaseLogarithm;set c.0 8;set c.1 2", 0, "3")>
  <InlineData("place c ~OperatorComponents.Component_BlurNumbers;set c.0 0|0|9|0|0", 0, "0|2.25|4.5|2.25|0")>
  <InlineData("place c ~OperatorComponents.Component_Truncate;set c.0 1|2|3|4|5|6|7|8|9|10;set c.1 0.2", 0, "2|3|4|5|6|7|8|9")>
  <InlineData("place c ~OperatorComponents.Component_Truncate_OBSOLETE;set c.0 1|2|3|4|5|6|7|8|9|10;set c.1 0.2", 0, "2|3|4|5|6|7|8|9")>
  <InlineData("place c ~OperatorComponents.Component_WeightedAverage;set c.0 1|3;set c.1 1|3", 0, "2.5")>
  <InlineData("place c ~OperatorComponents.Function_Round;set c.0 2.4", 2, "3")>
  <InlineData("place c ~OperatorComponents.Operator_Minimum;set c.0 4;set c.1 3", 0, "3")>
  <InlineData("place c ~OperatorComponents.Operator_Maximum;set c.0 4;set c.1 3", 0, "4")>
  <InlineData("place c ~OperatorComponents.Component_Extremes;set c.0 4;set c.1 7", 1, "7")>
  <InlineData("place c ~ComplexComponents.Component_CreateComplex;set c.0 3;set c.1 4", 0, "3+4i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_ComplexArgument;wire z c.0", 0, "0.927295218")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_ComplexComponent;wire z c.0", 1, "4")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_ComplexConjugate;wire z c.0", 0, "3-4i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_ComplexModulus;wire z c.0", 0, "5")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_SquareRoot_OBSOLETE;wire z c.0", 0, "2+1i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place c ~ComplexComponents.Component_Square_OBSOLETE;wire z c.0", 0, "-7+24i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_Sin_OBSOLETE;wire z c.0", 0, "1.298457581-0.6349639148i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_Cos_OBSOLETE;wire z c.0", 0, "0.8337300251+0.9888977058i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_Tan_OBSOLETE;wire z c.0", 0, "0.2717525853-1.083923327i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_ASin_OBSOLETE;wire z c.0", 0, "0.6662394325-1.061275062i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_ACos_OBSOLETE;wire z c.0", 0, "0.9045568943+1.061275062i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_ATan_OBSOLETE;wire z c.0", 0, "1.017221968-0.4023594781i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 0;set z.1 0;place c ~ComplexComponents.Component_Secant_OBSOLETE;wire z c.0", 0, "1")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_Cosecant_OBSOLETE;wire z c.0", 0, "0.6215180172+0.3039310016i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 -1;place c ~ComplexComponents.Component_CoTangent_OBSOLETE;wire z c.0", 0, "0.2176215619+0.8680141429i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 0;place c ~ComplexComponents.Component_Exponential_OBSOLETE;wire z c.0", 0, "2.718281828")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 -1;set z.1 0;place c ~ComplexComponents.Component_NaturalLogarithm_OBSOLETE;wire z c.0", 0, "3.141592654i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 0;set z.1 1;place c ~ComplexComponents.Component_Power_OBSOLETE;wire z c.0;wire z c.1", 0, "0.2078795764")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place w ~ComplexComponents.Component_CreateComplex;set w.0 1;set w.1 -1;place c ~ComplexComponents.Component_Addition_OBSOLETE;wire z c.0;wire w c.1", 0, "4+3i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place w ~ComplexComponents.Component_CreateComplex;set w.0 1;set w.1 -1;place c ~ComplexComponents.Component_Subtraction_OBSOLETE;wire z c.0;wire w c.1", 0, "2+5i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place w ~ComplexComponents.Component_CreateComplex;set w.0 1;set w.1 -1;place c ~ComplexComponents.Component_Multiplication_OBSOLETE;wire z c.0;wire w c.1", 0, "7+1i")>
  <InlineData("place z ~ComplexComponents.Component_CreateComplex;set z.0 3;set z.1 4;place w ~ComplexComponents.Component_CreateComplex;set w.0 1;set w.1 -1;place c ~ComplexComponents.Component_Division_OBSOLETE;wire z c.0;wire w c.1", 0, "-0.5+3.5i")>
  <InlineData("place c ~MatrixComponents.Component_ConstructMatrix;set c.0 2;set c.1 3;set c.2 1|2|3|4|5|6", 0, "Matrix 2x3 {1, 2, 3; 4, 5, 6}")>
  <InlineData("place m ~MatrixComponents.Component_ConstructMatrix;set m.0 2;set m.1 2;set m.2 2|0|0|4;place c ~MatrixComponents.Component_InvertMatrix;wire m c.0", 0, "Matrix 2x2 {0.5, 0; 0, 0.25}")>
  <InlineData("place m ~MatrixComponents.Component_ConstructMatrix;set m.0 2;set m.1 2;set m.2 1|2|3|4;place c ~MatrixComponents.Component_DeconstructMatrix;wire m c.0", 2, "1|2|3|4")>
  <InlineData("place m ~MatrixComponents.Component_ConstructMatrix;set m.0 2;set m.1 3;set m.2 1|2|3|4|5|6;place c ~MatrixComponents.Component_TransposeMatrix;wire m c.0", 0, "Matrix 3x2 {1, 4; 2, 5; 3, 6}")>
  <InlineData("place m ~MatrixComponents.Component_ConstructMatrix;set m.0 2;set m.1 3;set m.2 1|2|3|4|5|6;place c ~MatrixComponents.Component_SwapMatrixRows;wire m c.0;set c.1 0;set c.2 1", 0, "Matrix 2x3 {4, 5, 6; 1, 2, 3}")>
  <InlineData("place m ~MatrixComponents.Component_ConstructMatrix;set m.0 2;set m.1 3;set m.2 1|2|3|4|5|6;place c ~MatrixComponents.Component_SwapMatrixColumns;wire m c.0;set c.1 0;set c.2 2", 0, "Matrix 2x3 {3, 2, 1; 6, 5, 4}")>
  <InlineData("place c ~ColourComponents.Component_ColourHSL;set c.0 1;set c.1 0;set c.2 1;set c.3 0.5", 0, "255,255,0,0")>
  <InlineData("place c ~ColourComponents.Component_ColourRGB;set c.0 255;set c.1 255;set c.2 128;set c.3 0", 0, "255,255,128,0")>
  <InlineData("place c ~ColourComponents.Component_ColourRGB_Fractional;set c.0 1;set c.1 1;set c.2 0.5;set c.3 0", 0, "255,255,128,0")>
  <InlineData("place c ~ColourComponents.Component_ColourHSV;set c.1 0.3333333333", 0, "255,0,255,0")>
  <InlineData("place c ~ColourComponents.Component_ColourXYZ;set c.1 0.9505;set c.2 1;set c.3 1.089", 0, "255,255,255,255")>
  <InlineData("place c ~ColourComponents.Component_ColourCMYK;set c.1 1;set c.2 1", 0, "255,255,0,0")>
  <InlineData("place c ~ColourComponents.Component_ColourLAB;set c.1 1;set c.2 0.5;set c.3 0.5", 0, "255,255,255,255")>
  <InlineData("place c ~ColourComponents.Component_ColourLCH;set c.1 0.5;set c.2 0", 0, "255,119,119,119")>
  <InlineData("place k ~ColourComponents.Component_ColourRGB;set k.1 255;set k.2 128;place c ~ColourComponents.Component_ColourSplitAHSL;wire k c.0", 1, "0.08366013072")>
  <InlineData("place k ~ColourComponents.Component_ColourRGB;set k.1 255;set k.2 128;place c ~ColourComponents.Component_ColourSplitAHSV;wire k c.0", 3, "1")>
  <InlineData("place k ~ColourComponents.Component_ColourRGB;set k.1 255;set k.2 128;place c ~ColourComponents.Component_ColourSplitARGB;wire k c.0", 2, "0.5019607843")>
  <InlineData("place c ~ColourComponents.Component_CreateOGLMaterial;set c.3 0.5;set c.4 35", 0, "Material (diffuse 255,255,105,180, specular 255,255,255,255, emission 255,0,0,0, shine 0.35, transparency 0.5)")>
  <InlineData("place c ~ColourComponents.Component_InterpolateColours;set c.0 255,0,0;set c.1 0,0,255;set c.2 0.5", 0, "255,128,0,128")>
  <InlineData("place c ~ColourComponents.Component_ColourAddition_OBSOLETE;set c.0 255,0,0;set c.1 255,128,0", 0, "255,255,128,0")>
  <InlineData("place c ~ColourComponents.Component_SubtractColours_OBSOLETE;set c.0 255,128,0;set c.1 255,0,0", 0, "0,0,128,0")>
  <InlineData("place c ~ColourComponents.Component_MultiplyColours_OBSOLETE;set c.0 255,128,0;set c.1 255,0,0", 0, "255,255,0,0")>
  Public Sub JobComputes(lines As String, output As Integer, expected As String)
    ' Every row names its component "c", so the assertions below can look it up the same way
    ' whatever else the script placed or wired.
    Dim r = Script(lines)
    ' Only error-level messages must be absent, so a row can still pass while the component shows
    ' a warning or remark.
    Assert.Empty(r.Messages("c", Err))
    ' The expected text is split on '|' into items, and Assert.Equal checks count and order item
    ' by item. For example, the Range row asks for 5 steps over 0 To 10 and expects six items,
    ' 0|2|4|6|8|10. The output index picks which output is read: Jitter is checked on output 1,
    ' Round on output 2 and Extremes on output 1. Because of this split, an expected single value
    ' can never contain '|'.
    Assert.Equal(expected.Split("|"c), r.Out("c", output))
  End Sub

  ''' <summary>
  ''' Covers typing into the editor, keeping the expression through a copy, cancelling the editor, a
  ''' parse error and the warning from a bare default.
  ''' </summary>
  <Fact>
  Public Sub ExpressionIsTypedInTheEditorKeptByCopyAndReportsMistakes()
    ' With the default x = 3, "x^2+1" gives 3² + 1 = 10.
    Dim r = Expr("x^2+1")
    Assert.Equal({"10"}, r.Out("e", 0))
    ' The copy "e2" is never opened or typed into. Its 17 (4² + 1) after x is set to 4 can only
    ' come from the expression carried over from "e".
    r.Do("copy e2 e", "set e2.0 4")
    Assert.Equal({"17"}, r.Out("e2", 0))
    ' Without a typed answer the editor is cancelled and the expression stays.
    r.Do("open e")
    Assert.Equal({"10"}, r.Out("e", 0))
    ' A fresh component is used so the earlier valid expression plays no part. The parser's own
    ' text follows a fixed prefix naming (x, y), and that prefix is shared with
    ' ParserReportsMistakes.
    Assert.Equal({"表达式产生一个关于(x, y)的错误: Unexpected '^'"}, Expr("x^^2").Messages("e", Err))
    ' The default expression with no values gives nothing, with a warning naming the variables.
    Dim d = New HostRun().Do("place e MathComponents.ExpressionComponents.Component_Expression")
    ' No answer and no "open" here, so the component keeps its default expression. The assertion
    ' is at warning level, not Err, and expects exactly one warning.
    Assert.Equal({"表达式无法返回此变量的值:x, y"}, d.Messages("e", GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>The parser: precedence, functions, constants, text, points, complex numbers and its errors.</summary>
  <Theory>
  <InlineData("2+3*4", "14")>
  <InlineData("2^3^2", "512")>
  <InlineData("-x^2", "-9")>
  <InlineData("7 % 3 + 10 mod 4", "3")>
  <InlineData("x / 2", "1.5")>
  <InlineData("x > 2 and x < 5", "True")>
  <InlineData("not (x = 3) or x <> 3", "False")>
  <InlineData("x >= 3 xor x <= 2", "True")>
  <InlineData("sqrt(16) + abs(-2) + floor(2.7) + ceiling(0.2)", "9")>
  <InlineData("min(4, x, 9) + max(1, 7)", "10")>
  <InlineData("pow(2, 10)", "1024")>
  <InlineData("round(2.567, 2)", "2.57")>
  <InlineData("if(x > 2, 10, 20)", "10")>
  <InlineData("log(100) + ln(e) + log(8, 2)", "6")>
  <InlineData("cos(pi)", "-1")>
  <InlineData("2×3÷4", "1.5")>
  <InlineData("x²", "9")>
  <InlineData("Format(""{0}-{1}"", x, 2)", "3-2")>
  <InlineData("""a"" + ""b""", "ab")>
  <InlineData("{1,2,3}+{1,1,1}*2", "{3, 4, 5}")>
  <InlineData("complex(3, 4) * i", "-4+3i")>
  <InlineData("(-8)^(1/3)", "1+1.732050808i")>
  <InlineData("2147483647 + 1", "2147483648")>
  Public Sub ParserEvaluates(expression As String, expected As String)
    ' Worked with x = 3. "2^3^2" = 512 shows that ^ groups from the right: 3^2 = 9, then 2^9.
    ' "-x^2" = -9 shows that negation applies after the power. "7 % 3 + 10 mod 4" = 1 + 2 = 3.
    ' "complex(3, 4) * i" = 3i + 4i² = -4+3i. "(-8)^(1/3)" gives the complex root 1+1.732i rather
    ' than -2. "2147483647 + 1" shows the sum moves past the Int32 maximum instead of wrapping.
    Assert.Equal({expected}, Expr(expression).Out("e", 0))
  End Sub

  <Theory>
  <InlineData("1 +", "The expression ends too early")>
  <InlineData("foo(1)", "Unknown function 'foo'")>
  <InlineData("q + 1", "Unknown variable 'q'")>
  <InlineData("(1 + 2", "Expected ')' but found the end")>
  <InlineData("""a"" * 2", "Operator '*' is not defined for text")>
  <InlineData("sqrt(1, 2)", "Function takes one argument, not 2")>
  <InlineData("x $ 2", "Unexpected character '$' at position 3")>
  <InlineData("""open", "Text is missing its closing quote")>
  <InlineData("x % 0", "Modulus by zero")>
  <InlineData("{1,2} < {2,3}", "Point and Point cannot be ordered")>
  Public Sub ParserReportsMistakes(expression As String, message As String)
    ' Positions in messages count from 1: in "x $ 2" the '$' is the third character, so the
    ' message says position 3.
    Assert.Equal({"表达式产生一个关于(x, y)的错误: " & message}, Expr(expression).Messages("e", Err))
  End Sub

  ''' <summary>The operations layer: each operand pair, swapped or widened when needed, and the pairs it refuses.</summary>
  <Theory>
  <InlineData("VariableAddition", "set c.0 True;set c.1 2", "3", "")>
  <InlineData("VariableAddition", "set c.0 2;set c.1 0.5", "2.5", "")>
  <InlineData("VariableAddition", "set c.0 2147483647;set c.1 1", "2147483648", "")>
  <InlineData("VariableAddition", "place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 1;wire z c.0;set c.1 2", "3+1i", "")>
  <InlineData("VariableAddition", "place k ~ColourComponents.Component_ColourRGB;set k.1 200;wire k c.0;wire k c.1", "255,255,0,0", "")>
  <InlineData("VariableAddition", "place k ~ColourComponents.Component_ColourRGB;wire k c.0;set c.1 1,2,3", "", "加法是未定义的[Colour]和[Point]")>
  <InlineData("VariableAddition", "place m ~MatrixComponents.Component_ConstructMatrix;set m.0 1;set m.1 2;set m.2 1|2;wire m c.0;wire m c.1", "Matrix 1x2 {2, 4}", "")>
  <InlineData("VariableSubtraction", "set c.0 2;set c.1 5", "-3", "")>
  <InlineData("VariableSubtraction", "set c.0 {1,2,3};set c.1 {1,1,1}", "{0, 1, 2}", "")>
  <InlineData("VariableSubtraction", "set c.0 2;set c.1 {1,1,1}", "", "减法是未定义的[Integer]和[Point]")>
  <InlineData("VariableSubtraction", "place m ~MatrixComponents.Component_ConstructMatrix;set m.0 1;set m.1 2;set m.2 1|2;place n ~MatrixComponents.Component_ConstructMatrix;set n.0 2;set n.1 1;set n.2 1|2;wire m c.0;wire n c.1", "", "矩阵减法仅定义于两个矩阵大小相同时。")>
  <InlineData("VariableMultiplication", "set c.0 2;set c.1 {1,2,3}", "{2, 4, 6}", "")>
  <InlineData("VariableMultiplication", "set c.0 {1,2,3};set c.1 {4,5,6}", "{4, 10, 18}", "")>
  <InlineData("VariableMultiplication", "place z ~ComplexComponents.Component_CreateComplex;set z.0 1;set z.1 1;wire z c.1;set c.0 3", "3+3i", "")>
  <InlineData("VariableMultiplication", "place m ~MatrixComponents.Component_ConstructMatrix;set m.0 1;set m.1 3;set m.2 1|2|3;wire m c.0;set c.1 {1,1,1}", "Matrix 1x1 {6}", "")>
  <InlineData("VariableMultiplication", "place m ~MatrixComponents.Component_ConstructMatrix;set m.0 1;set m.1 2;set m.2 1|2;wire m c.0;wire m c.1", "", "矩阵乘法仅定义于A中的列数与B中的行数相匹配时。")>
  Public Sub OperationsDispatchOnOperandTypes(component As String, lines As String, expected As String, message As String)
    ' The component name only completes the class name, so rows pass "VariableAddition" and not
    ' the full type. Extra components such as "z", "k", "m" or "n" are placed and wired by the
    ' row's own lines, and those lines may use "~" because Script expands it.
    Dim r = Script("place c ~OperatorComponents.Component_" & component & ";" & lines)
    ' An empty message marks a row that must succeed; any other message marks a refused operand
    ' pair.
    If message = "" Then
      Assert.Empty(r.Messages("c", Err))
      ' Sample widenings: True + 2 = 3 treats the Boolean as 1. A colour with red 200 added to
      ' itself gives red 255, not 400. A 1x3 matrix {1, 2, 3} times the point {1,1,1} gives the
      ' 1x1 matrix {6}, from 1 + 2 + 3.
      Assert.Equal({expected}, r.Out("c", 0))
    Else
      ' Contains, not Equal, so other errors may appear beside the expected one, and the output is
      ' not checked on failure rows.
      Assert.Contains(message, r.Messages("c", Err))
    End If
  End Sub

  ''' <summary>
  ''' Each check here is made by a component itself, apart from the parser, and each expects exactly
  ''' one error text unless outputs are also read.
  ''' </summary>
  <Fact>
  Public Sub MistakesTheComponentsCheckGiveTheirMessages()
    ' Dividing 1 by 0 gives a single error rather than an infinite or NaN output.
    Assert.Equal({"除数为零"}, Script("place c ~OperatorComponents.Operator_Division;set c.0 1;set c.1 0").Messages("c", Err))
    ' The obsolete factorial overflows at 21 with the message naming 21!.
    Assert.Equal({"Factorial resulted in mathematical overflow (21!)"}, Script("place c ~FunctionComponents.Component_Factorial_OBSOLETE;set c.0 21").Messages("c", Err))
    ' It overflows at 13 too, since 13! = 6227020800 is past the Int32 maximum 2147483647, while
    ' 12! = 479001600 still fits.
    Assert.Equal({"Factorial resulted in mathematical overflow (13!)"}, Script("place c ~FunctionComponents.Component_Factorial_OBSOLETE;set c.0 13").Messages("c", Err))
    ' Past 12! the factorial is a number; past 170! it is too large, with an error.
    Assert.Equal({"6227020800"}, Script("place c ~FunctionComponents.Component_Factorial;set c.0 13").Out("c", 0))
    ' The current component returns 13! as a plain number. 170! ≈ 7.26e306 still fits in a Double,
    ' but 171! is past the Double maximum, so 171 is the first input to fail.
    Assert.Equal({"因子太大导致无法被计算(171!)"}, Script("place c ~FunctionComponents.Component_Factorial;set c.0 171").Messages("c", Err))
    ' A list mixing numbers with text that cannot be read as a number.
    Dim m = Script("place c ~OperatorComponents.Component_MassAddition;set c.0 1|abc|2")
    ' The unsupported item raises one error instead of stopping the whole calculation.
    Assert.Equal({"并非全部输入数据类型都被支持"}, m.Messages("c", Err))
    ' Output 0 still holds the total of the items it could use, 1 + 2 = 3, which skips "abc".
    Assert.Equal({"3"}, m.Out("c", 0))
    ' The weights 1 and -1 sum to zero, so there is nothing valid to divide by.
    Dim w = Script("place c ~OperatorComponents.Component_WeightedAverage;set c.0 1|3;set c.1 1|-1")
    ' The zero weight sum is reported as the only error.
    Assert.Equal({"全部值的附加权重等于零,这是无效的"}, w.Messages("c", Err))
    ' Output 0 holds one null item, not an empty list, so the failed average still keeps its
    ' single slot.
    Assert.Equal(New String() {Nothing}, w.Out("c", 0))
    ' The same component succeeds in the theory row when wired from a Series, but here the list
    ' 1|2 is set directly on its input and gives this single error.
    Assert.Equal({"偏差只能计算整数、数值、点和向量"}, Script("place c ~OperatorComponents.Component_RelativeDifferences;set c.0 1|2").Messages("c", Err))
    ' One point in the list is enough to make Truncate refuse the whole list.
    Assert.Equal({"截断需要纯非复数值列表"}, Script("place c ~OperatorComponents.Component_Truncate;set c.0 1|{1,2,3};set c.1 0.2").Messages("c", Err))
  End Sub

  ''' <summary>
  ''' Each block sets a menu option, checks the output, then copies the component and checks that
  ''' the option still holds on the copy.
  ''' </summary>
  <Fact>
  Public Sub MenuOptionsChangeTheOutputAndSurviveACopy()
    ' Trigonometry reads its input in degrees once the input's menu says so.
    Dim t = Script("place c ~FunctionComponents.FuncSin;set c.0 90;menu c.0 Degrees")
    ' With input 0 in degrees, sin(90°) = 1.
    Assert.Equal({"1"}, t.Out("c", 0))
    ' The copy "d" gets no menu command, so its 0.5 = sin(30°) depends on the degree setting
    ' coming across with the copy.
    t.Do("copy d c", "set d.0 30")
    Assert.Equal({"0.5"}, t.Out("d", 0))
    ' Switching the original back shows the option works both ways.
    t.Do("menu c.0 Radians")
    ' 90 is now read as radians: sin(90) ≈ 0.894.
    Assert.Equal({"0.8939966636"}, t.Out("c", 0))
    ' Colour channels as bytes instead of fractions.
    Dim s = Script("place k ~ColourComponents.Component_ColourRGB;set k.1 255;set k.2 128;place c ~ColourComponents.Component_ColourSplitARGB;wire k c.0;menu c 整数通道(&I)")
    ' Green 128 comes out as a byte. Without the menu option the theory row reads the same output
    ' as 128/255 ≈ 0.50196.
    Assert.Equal({"128"}, s.Out("c", 2))
    ' The copy gets its own wire from "k" before it is read, so the only thing it takes from "c"
    ' here is the menu option.
    s.Do("copy d c", "wire k d.0")
    ' The copy also reports 128, not a fraction, so the byte setting went with it.
    Assert.Equal({"128"}, s.Out("d", 2))
    ' Random numbers as integers.
    Dim n = Script("place c ~FunctionComponents.Component_Random;set c.0 0 To 10;set c.1 5;set c.2 2;menu c 整数值(&I)")
    ' Each value must be a whole number from 0 to 10, matching the 0 To 10 range set on input 0.
    Assert.All(n.Out("c", 0), Sub(v) Assert.Matches("^([0-9]|10)$", v))
    ' The copy's inputs are set again to the same values as the original's.
    n.Do("copy d c", "set d.0 0 To 10", "set d.1 5", "set d.2 2")
    ' Equal lists mean that, with identical inputs and the integer option carried over, the copy
    ' draws the same values in the same order.
    Assert.Equal(n.Out("c", 0), n.Out("d", 0))
  End Sub
End Class
