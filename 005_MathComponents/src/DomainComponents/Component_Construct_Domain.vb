Option Strict On
Option Explicit On

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace DomainComponents
''' <summary>
''' Describes a 1D interval
''' </summary>
Public Class Component_ConstructDomain
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_ConstructDomain class.
    ''' </summary>
    Public Sub New()
        MyBase.New("构造区间", "Dom", "从两个数字极值创建一个数字区间。", "数学", "区间")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("区间起始", "A", "数字区间的起始值", GH_ParamAccess.item, 0)
        pManager.AddNumberParameter("区间末尾", "B", "数字区间的末尾值", GH_ParamAccess.item, 1)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddIntervalParameter("区间", "I", "介于{A}和{B}之间的数字区间", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim a As Double = 0.0
        Dim b As Double = 0.0

        If (DA.GetData(0, a) AndAlso DA.GetData(1, b)) Then

            ' The ends are kept in the given order, so A greater than B produces a decreasing
            ' interval. For example, A=1, B=0 gives a domain from 1 to 0.
            Dim domain As New Rhino.Geometry.Interval(a, b)

            DA.SetData(0, domain)
        End If


    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    '''' <summary>
    '''' Provides an Icon for the component.
    '''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.ComposeInterval_24x24
        End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{D1A28E95-CF96-4936-BF34-8BF142D731BF}")
        End Get
    End Property
End Class

''' <summary>
''' Deconstructs a given interval
''' </summary>
Public Class Component_DeconstructDomain
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the DeconstructDomain class.
    ''' </summary>
    Public Sub New()
        MyBase.New("解构区间", "DeDomain", "将数字区间解构成其组成部分。", "数学", "区间")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddIntervalParameter("区间", "I", "基准区间", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("起始", "S", "区间的起始", GH_ParamAccess.item)
        pManager.AddNumberParameter("末尾", "E", "区间的末尾", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim domain As GH_Interval = Nothing
        If DA.GetData(0, domain) Then
            ' T0 and T1 are returned as stored, not as Min and Max, so a decreasing interval keeps
            ' its direction.
            DA.SetData(0, domain.Value.T0)
            DA.SetData(1, domain.Value.T1)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    '''' <summary>
    '''' Provides an Icon for the component.
    '''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.DecomposeInterval_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{825EA536-AEBB-41e9-AF32-8BAEB2ECB590}")
        End Get
    End Property
End Class

''' <summary>
''' Constructs a series of consecutive number domains
''' </summary>
Public Class Component_MakeConsecutiveDomains
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the ConsecutiveDomains class.
    ''' </summary>
    Public Sub New()
        MyBase.New("连续区间", "Consec", "从一列数值创建连续区间", "数学", "区间")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.ConsecutiveIntervals_24x24
        End Get
    End Property

    ''' <summary> 
    ''' Returns the exposure level for this component in the UI.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property
    
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{95992B33-89E1-4d36-BD35-2754A11AF21E}")
        End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("数值", "N", "连续区间的数值", GH_ParamAccess.list, New Double() {0, 0.5, 1, 1.5, 2})
        pManager.AddBooleanParameter("累加", "A", "若True,值被累加到总和", GH_ParamAccess.item, True)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddIntervalParameter("区间", "D", "描述数值之间空间的区间", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim values As New List(Of Double)
        Dim add As Boolean = True

        ' N values produce N-1 intervals. A list with a single value produces an empty output
        ' list.
        If DA.GetDataList(0, values) AndAlso DA.GetData(1, add) AndAlso values.Count <> 0 Then

            ' The first value is always the start of the first interval and is never treated as a
            ' width.
            Dim t0 As Double = values(0)
            Dim t1 As Double = t0

            Dim tList As New List(Of Rhino.Geometry.Interval)

            For i As Integer = 1 To values.Count - 1
                ' With A=True each value is a width added to the running end. The default {0, 0.5,
                ' 1, 1.5, 2} gives [0,0.5], [0.5,1.5], [1.5,3] and [3,5]. With A=False each value
                ' is an absolute end, giving [0,0.5], [0.5,1], [1,1.5] and [1.5,2].
                If (add) Then t1 = t0 + values(i) Else t1 = values(i)
                tList.Add(New Rhino.Geometry.Interval(t0, t1))
                t0 = t1
            Next

            DA.SetDataList(0, tList)

        End If
    End Sub
End Class

''' <summary>
''' Constructs a domain around a series of numbers
''' </summary>
Public Class Component_NumericBounds
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_NumericBounds class.
    ''' </summary>
    Public Sub New()
        MyBase.New("边界", "Bnd", "创建一个围绕一列数值的数字区间。", "数学", "区间")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        ' Input
        pManager.AddNumberParameter("数值", "N", "要包含在边界中的数值", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        ' Output
        pManager.AddIntervalParameter("区间", "I", "介于{N}中最小和最大数值之间的数字区间", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)
        ' Cast input data.
        Dim values As New List(Of GH_Number)
        If Not DA.GetDataList(0, values) Then Return

        ' Test for content.
        If values.Count = 0 Then Return

        ' These seeds are replaced by the first valid number, so they never reach the output while
        ' hasData is True.
        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue
        Dim hasData As Boolean = False

        For Each val As GH_Number In values
            ' Null and invalid items are skipped instead of failing the whole list.
            If val IsNot Nothing AndAlso val.IsValid Then

                hasData = True
                min = System.Math.Min(min, val.Value)
                max = System.Math.Max(max, val.Value)
            End If
        Next

        If Not hasData Then
            ' When every item is null or invalid, the output is an unset interval rather than one
            ' built from the seed values.
            DA.SetData(0, New GH_Interval(Rhino.Geometry.Interval.Unset))
        Else
            ' The output is always increasing, from min to max. A single valid value gives a
            ' singleton interval.
            DA.SetData(0, New GH_Interval(New Rhino.Geometry.Interval(min, max)))
        End If

    End Sub

    ''' <summary>
    ''' Provides an Icon for the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.NumericBounds_24x24
        End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{F44B92B0-3B5B-493a-86F4-FD7408C3DAF3}")
        End Get
    End Property
End Class

Public Class Component_NumericBounds2D
    Inherits GH_Component

    '/// <summary>  
    '/// Initializes a new instance of the Point2Domain2 class.  
    '/// </summary>  
    Public Sub New()
        MyBase.New("边界2D", "Bnd", "创建一个围绕一列坐标的二维数字区间。", "数学", "区间")
    End Sub

    '/// <summary>  
    '/// Registers all the input parameters for this component.  
    '/// </summary>  
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("坐标", "C", "包含在边界中的二维坐标", GH_ParamAccess.list)
    End Sub

    '/// <summary>  
    '/// Registers all the output parameters for this component.  
    '/// </summary>  
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddInterval2DParameter("区间", "I", "介于{N.x;N.y}中最小和最大数值之间的二维数字区间", GH_ParamAccess.item)
    End Sub

    '/// <summary>  
    '/// This is the method that actually does the work.  
    '/// </summary>  
    '/// <param name="DA">The DA object can be used to retrieve data from input parameters and  
    '/// to store data in output parameters.</param>  
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        Dim coords As New List(Of GH_Point)
        If DA.GetDataList(0, coords) AndAlso coords.Count <> 0 Then


            Dim minx As Double = Double.MaxValue
            Dim maxx As Double = Double.MinValue
            Dim miny As Double = Double.MaxValue
            Dim maxy As Double = Double.MinValue
            Dim hasData As Boolean = False

            For Each coord As GH_Point In coords


                If coord IsNot Nothing AndAlso coord.IsValid Then

                    ' X and Y are bounded independently and Z is ignored, so points at any height
                    ' give the same result.
                    minx = System.Math.Min(minx, coord.Value.X)
                    maxx = System.Math.Max(maxx, coord.Value.X)
                    miny = System.Math.Min(miny, coord.Value.Y)
                    maxy = System.Math.Max(maxy, coord.Value.Y)
                    hasData = True

                End If

            Next

            If Not hasData Then
                DA.SetData(0, New UVInterval(Rhino.Geometry.Interval.Unset, Rhino.Geometry.Interval.Unset))
                Return
            End If

            ' The result is a pair of intervals, the first over X and the second over Y.
            Dim uvinterval As New UVInterval(New Rhino.Geometry.Interval(minx, maxx), New Rhino.Geometry.Interval(miny, maxy))
            DA.SetData(0, uvinterval)

        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.quarternary Or GH_Exposure.obscure
        End Get
    End Property

    '/// <summary>  
    '/// Provides an Icon for the component.  
    '/// </summary>  
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.CoordinateBounds_24x24
        End Get
    End Property

    '/// <summary>  
    '/// Gets the unique ID for this component. Do not change this ID after release.  
    '/// </summary>  
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{DD53B24C-003A-4a04-B185-A44D91633CBE}")
        End Get
    End Property
End Class

Public Class Component_Includes
    Inherits GH_Component


    Sub New()
        MyBase.New("包含", "Inc", "测试数字值是否包含在区间中", "数学", "区间")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{F217F873-92F1-47ae-AD71-CA3C5A45C3F8}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.DomainIncludes_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("值", "V", "要测试包含的值", GH_ParamAccess.item)
        pManager.AddIntervalParameter("区间", "D", "用来测试的区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0, 1))
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddBooleanParameter("包含", "I", "若True，则此值包含在此区间中", GH_ParamAccess.item)
        pManager.AddNumberParameter("偏差", "D", "此值与区间内最近值之距离", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim n As Double
        Dim domain As GH_Interval = Nothing
        If DA.GetData(0, n) AndAlso DA.GetData(1, domain) Then

            If domain.Value.IncludesParameter(n) Then

                DA.SetData(0, New GH_Boolean(True))
                DA.SetData(1, New GH_Number(0.0))

            Else

                DA.SetData(0, New GH_Boolean(False))
                ' The deviation is the distance to the nearer end. For value 1.5 and domain [0,1]
                ' it is 0.5. Using Min and Max makes this work for decreasing domains too.
                DA.SetData(1, New GH_Number(System.Math.Min(System.Math.Abs(n - domain.Value.Min), System.Math.Abs(n - domain.Value.Max))))

            End If
        End If
    End Sub
End Class

Public Class Component_RemapNumbers_OBSOLETE
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_RemapNumbers class.
    ''' </summary>
    Public Sub New()
        MyBase.New("重映射数值", "ReMap", "将数值重映射到一个新数字区间内", "数学", "区间")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Hidden keeps the component off the toolbar, while its fixed GUID still lets
            ' documents that contain it load.
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{9624AEEB-F2A1-49da-B1C7-8789DB217177}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.RemapNumbers_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("值", "V", "Values to remap", GH_ParamAccess.list)
        pManager.AddIntervalParameter("来源", "S", "(可选)来源区间。若留空，将使用此值范围。", GH_ParamAccess.item)
        pManager.AddIntervalParameter("目标", "T", "目标区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0, 1))
        ' Without a source, S keeps the Unset value, which is not valid, so the source range is
        ' computed from the values below.
        pManager(1).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("结果", "R", "Remapped numbers.", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim values As New List(Of Double)
        Dim source As Rhino.Geometry.Interval = Rhino.Geometry.Interval.Unset
        Dim target As Rhino.Geometry.Interval = Rhino.Geometry.Interval.Unset

        If DA.GetDataList(0, values) Then

            ' The return value is ignored here because S is optional.
            DA.GetData(1, source)

            If DA.GetData(2, target) Then

                If (values.Count <> 0) AndAlso target.IsValid Then

                    If Not source.IsValid Then
                        Dim min As Double = Double.MaxValue
                        Dim max As Double = Double.MinValue

                        For i As Integer = 0 To values.Count - 1
                            min = System.Math.Min(min, values.Item(i))
                            max = System.Math.Max(max, values.Item(i))
                        Next

                        ' The source range spans the smallest and largest input values, for
                        ' example [2,8] for {5, 2, 8}.
                        source = New Rhino.Geometry.Interval(min, max)
                    End If

                    ' Check for singletons
                    If (source.IsSingleton OrElse target.IsSingleton) Then

                        For i As Integer = 0 To values.Count - 1
                            values(i) = target.Mid
                        Next

                        DA.SetDataList(0, values)
                        Return

                    End If

                    Dim sd As Double = 1.0 / source.Length
                    Dim td As Double = target.Length

                    For i As Integer = 0 To values.Count - 1
                        Dim val As Double = (values(i) - source.T0) * sd
                        values(i) = target.T0 + val * td
                    Next

                    DA.SetDataList(0, values)

                End If
            End If

        End If
    End Sub

End Class

Public Class Component_RemapNumbers_OBSOLETE_AS_WELL
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_RemapNumbers class.
    ''' </summary>
    Public Sub New()
        MyBase.New("重映射数值", "ReMap", "将数值重映射到一个新数字区间内", "数学", "区间")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{FA314286-867B-41fa-A7F6-3F474197BB81}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.RemapNumbers_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("值", "V", "要重映射的值", GH_ParamAccess.item)
        pManager.AddIntervalParameter("来源", "S", "Optional source domain.", GH_ParamAccess.item, New Rhino.Geometry.Interval(0.0, 1.0))
        pManager.AddIntervalParameter("目标", "T", "目标区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0.0, 1.0))
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("结果", "R", "Remapped number.", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim value As Double = Double.NaN
        Dim source As Rhino.Geometry.Interval = Rhino.Geometry.Interval.Unset
        Dim target As Rhino.Geometry.Interval = Rhino.Geometry.Interval.Unset

        If (DA.GetData(0, value) AndAlso DA.GetData(1, source) AndAlso DA.GetData(2, target)) Then

            If (Rhino.RhinoMath.IsValidDouble(value) AndAlso target.IsValid AndAlso source.IsValid) Then

                ' A singleton source has zero length and would divide by zero below, so the target
                ' midpoint is returned instead.
                If source.IsSingleton OrElse target.IsSingleton Then

                    DA.SetData(0, target.Mid)

                Else

                    ' The value is not clamped. Value 5 with source [0,10] and target [100,200]
                    ' gives pct 0.5 and result 150. Value 15 gives pct 1.5 and result 250.
                    Dim pct As Double = (value - source.T0) / source.Length
                    value = target.T0 + pct * target.Length
                    DA.SetData(0, value)

                End If
            End If
        End If
    End Sub

End Class
End Namespace
