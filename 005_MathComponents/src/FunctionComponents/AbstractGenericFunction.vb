' Provides the shared machinery for one-input, one-output math components that apply a function to
' a single value of several kinds. SolveInstance reads the item and turns text into a typed value.
' It converts to radians when the input is switched to degrees, then dispatches on the value's
' kind to one of six overridable Func_ methods, whose result becomes the output.
' BeforeSolveInstance must run first, because it caches the degrees flag that SolveInstance reads.
' Subclasses override only the Func_ methods for the kinds they support, and the rest report an
' error and yield Nothing.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

Namespace FunctionComponents
    Public MustInherit Class AbstractGenericFunction
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New(ByVal name As String, ByVal abb As String, ByVal desc As String, ByVal cat As String, ByVal subcat As String)
            MyBase.New(name, abb, desc, cat, subcat)
        End Sub

        ''' <summary>
        ''' Initialization code supplied when the component is created is passed on to input 0, so
        ''' that input starts with that value.
        ''' </summary>
        Public Sub SetInitCode(ByVal code As String) Implements Grasshopper.Kernel.IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(0, code)
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("值", "x", "输入的值", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "y", "输出的值", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim x As IGH_QuickCast = Nothing
            ' When no item arrives, or the item is null, the solve ends with the output left
            ' unset.
            If Not DA.GetData(0, x) Then Return
            If x Is Nothing Then Return

            Dim res As Object = Nothing

            ' StringToQC parses text into a typed value before dispatch. A string it cannot parse
            ' gives null, and an error naming this component is added.
            If x.QC_Type() = GH_QuickCastType.text Then
                x = MathComponents.OperatorComponents.AbstractGenericOperator.StringToQC(x.QC_Text)
                If x Is Nothing Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的文本")
                    Return
                End If
            End If

            Select Case x.QC_Type
                ' Booleans share the integer branch and are read through QC_Int. With degrees on,
                ' the radians value is no longer an integer, so it goes to Func_Num instead: 180
                ' becomes pi, and a cosine then gives -1.
                Case GH_QuickCastType.bool, GH_QuickCastType.int
                    If m_degrees Then
                        res = Func_Num(Rhino.RhinoMath.ToRadians(x.QC_Int))
                    Else
                        res = Func_Int(x.QC_Int)
                    End If
                Case GH_QuickCastType.num
                    If m_degrees Then
                        res = Func_Num(Rhino.RhinoMath.ToRadians(x.QC_Num))
                    Else
                        res = Func_Num(x.QC_Num)
                    End If
                Case GH_QuickCastType.complex
                    Dim C As Complex = x.QC_Complex
                    ' Degree conversion is applied to every part of a composite value before the
                    ' function sees it: here both the real and imaginary parts, and below each
                    ' coordinate or endpoint.
                    If m_degrees Then
                        C.Real = Rhino.RhinoMath.ToRadians(C.Real)
                        C.Imaginary = Rhino.RhinoMath.ToRadians(C.Imaginary)
                    End If
                    res = Func_Cpx(C)
                Case GH_QuickCastType.pt
                    Dim P As Point3d = x.QC_Pt
                    If m_degrees Then
                        P.X = Rhino.RhinoMath.ToRadians(P.X)
                        P.Y = Rhino.RhinoMath.ToRadians(P.Y)
                        P.Z = Rhino.RhinoMath.ToRadians(P.Z)
                    End If
                    res = Func_Pt(P)
                Case GH_QuickCastType.vec
                    Dim V As Vector3d = x.QC_Vec
                    If m_degrees Then
                        V.X = Rhino.RhinoMath.ToRadians(V.X)
                        V.Y = Rhino.RhinoMath.ToRadians(V.Y)
                        V.Z = Rhino.RhinoMath.ToRadians(V.Z)
                    End If
                    res = Func_Vec(V)
                Case GH_QuickCastType.interval
                    Dim D As Interval = x.QC_Interval
                    If m_degrees Then
                        D.T0 = Rhino.RhinoMath.ToRadians(D.T0)
                        D.T1 = Rhino.RhinoMath.ToRadians(D.T1)
                    End If
                    res = Func_Dom(D)
                ' Any other kind ends with an error naming the plural of the value's type name and
                ' leaves the output unset.
                Case Else
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的" & GH_Convert.ToPlural(CType(x, IGH_Goo).TypeName))
                    Return
            End Select

            ' This line runs for every supported kind, even when a default Func_ method has
            ' returned Nothing after adding its error.
            DA.SetData(0, res)
        End Sub

        ''' <summary>
        ''' Each default Func_ method marks its kind as unsupported by this component. It adds an
        ''' error naming the component and returns Nothing.
        ''' </summary>
        Protected Overridable Function Func_Int(ByVal x As Integer) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的整数")
            Return Nothing
        End Function

        Protected Overridable Function Func_Num(ByVal x As Double) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的数值")
            Return Nothing
        End Function

        Protected Overridable Function Func_Cpx(ByVal x As Complex) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的复数")
            Return Nothing
        End Function

        Protected Overridable Function Func_Pt(ByVal x As Point3d) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的点")
            Return Nothing
        End Function

        Protected Overridable Function Func_Vec(ByVal x As Vector3d) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的向量")
            Return Nothing
        End Function

        Protected Overridable Function Func_Dom(ByVal x As Interval) As Object
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, Name & "是未定义的区间")
            Return Nothing
        End Function

        ''' <summary>
        ''' Holds whether input 0 works in degrees; it is refreshed once per solution, not per item.
        ''' </summary>
        Private m_degrees As Boolean
        ''' <summary>
        ''' Reads UseDegrees from input 0, which must be the Param_GenericObject registered above,
        ''' or the cast throws.
        ''' </summary>
        Protected Overrides Sub BeforeSolveInstance()
            MyBase.BeforeSolveInstance()
            m_degrees = CType(Params.Input(0), Param_GenericObject).UseDegrees
        End Sub

        Public MustOverride Overrides ReadOnly Property ComponentGuid() As System.Guid

        Protected MustOverride Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    End Class
End Namespace
