' Averages a list that may hold numbers, complex values, points, vectors or colours, and writes
' one value of the matching kind. SolveInstance first scans every item to rule out the kinds it
' cannot be. It then picks the first kind still possible, in the order number, complex, point,
' vector, colour. A second pass sums the items through that kind's quick-cast accessor and divides
' by the count of non-null items. Mixed kinds that fit no single kind end the solution with an
' error.
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports MathComponents.ColourComponents

Namespace OperatorComponents
  Public Class Component_Average
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Average class.
    ''' </summary>
    Public Sub New()
      MyBase.New("平均", "Avr", "求解一组项的算术平均值", "数学", "实用")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("输入", "I", "输入平均值", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("算术平均值", "AM", "全部输入值的算术平均值", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Items are read through IGH_QuickCast so different kinds can share one list; null entries
      ' are skipped both in the type scan and in every averaging loop.
      Dim values As New List(Of IGH_QuickCast)
      If Not DA.GetDataList(0, values) Then Return
      ' An empty list leaves the output unset.
      If values.Count = 0 Then Return

      ' Each flag starts true and is cleared by every item that rules that kind out. Item types
      ' not named in the Select leave all flags as they are, so such items are averaged under
      ' whichever kind survives.
      Dim isNumber As Boolean = True
      Dim isComplex As Boolean = True
      Dim isPoint As Boolean = True
      Dim isVector As Boolean = True
      Dim isColour As Boolean = True

      For i As Int32 = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For

        Select Case values(i).QC_Type
          Case GH_QuickCastType.bool, GH_QuickCastType.int, GH_QuickCastType.num
            isPoint = False
            isVector = False
            isColour = False
          ' Complex leaves only isComplex set, so numbers mixed with complex values are averaged
          ' as complex.
          Case GH_QuickCastType.complex
            isNumber = False
            isPoint = False
            isVector = False
            isColour = False
          ' A point leaves isVector set, so a list of points and vectors is averaged as vectors,
          ' with every item read through QC_Vec.
          Case GH_QuickCastType.pt
            isNumber = False
            isComplex = False
            isColour = False
          Case GH_QuickCastType.vec
            isNumber = False
            isComplex = False
            isPoint = False
            isColour = False
          Case GH_QuickCastType.col
            isNumber = False
            isComplex = False
            isPoint = False
            isVector = False
        End Select

        ' Once no kind fits, for example a number followed by a point, the scan stops with an
        ' error and no output.
        If Not isNumber AndAlso Not isComplex AndAlso Not isPoint AndAlso Not isVector AndAlso Not isColour Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "平均操作所需列表中数据类型应相同")
          Exit Sub
        End If

      Next

      If isNumber Then
        Dim sum As Double = 0
        Dim count As Int32 = 0
        For index As Int32 = 0 To values.Count - 1
          If values(index) Is Nothing Then Continue For
          sum += values(index).QC_Num
          count += 1
        Next
        ' The count excludes nulls, so a list holding only nulls gives no output instead of
        ' dividing by zero.
        If count <> 0 Then DA.SetData(0, sum / count)

      ElseIf isComplex Then
        Dim sum As Complex = Complex.Zero
        Dim count As Int32 = 0
        For index As Int32 = 0 To values.Count - 1
          If values(index) Is Nothing Then Continue For
          sum += values(index).QC_Complex
          count += 1
        Next
        If count <> 0 Then DA.SetData(0, sum / count)

      ElseIf isPoint Then
        Dim sum As Point3d = Point3d.Origin
        Dim count As Int32 = 0
        For index As Int32 = 0 To values.Count - 1
          If values(index) Is Nothing Then Continue For
          sum += values(index).QC_Pt
          count += 1
        Next
        If count <> 0 Then DA.SetData(0, sum / count)

      ElseIf isVector Then
        Dim sum As Vector3d = Vector3d.Zero
        Dim count As Int32 = 0
        For index As Int32 = 0 To values.Count - 1
          If values(index) Is Nothing Then Continue For
          sum += values(index).QC_Vec
          count += 1
        Next
        If count <> 0 Then DA.SetData(0, sum / count)

      ElseIf isColour Then
        ' Colours are averaged channel by channel, alpha included, using integer sums.
        Dim sumA As Int32 = 0
        Dim sumR As Int32 = 0
        Dim sumG As Int32 = 0
        Dim sumB As Int32 = 0
        Dim count As Int32 = 0
        For index As Int32 = 0 To values.Count - 1
          If values(index) Is Nothing Then Continue For
          Dim col As Color = values(index).QC_Col
          sumA += col.A
          sumR += col.R
          sumG += col.G
          sumB += col.B
          count += 1
        Next
        ' Each channel mean is rounded by Convert.ToInt32, which sends halves to the even integer:
        ' red values 10 and 11 give 10.5, stored as 10.
        If count <> 0 Then DA.SetData(0, ColourUtil.ColourFromARGB(Convert.ToInt32(sumA / count), Convert.ToInt32(sumR / count), Convert.ToInt32(sumG / count), Convert.ToInt32(sumB / count)))
      End If
    End Sub

    ''' <summary>
    ''' Provides an Icon for the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.Average_24x24
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{7986486C-621A-48fb-8F27-A28A22C91CC9}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property
  End Class


End Namespace
