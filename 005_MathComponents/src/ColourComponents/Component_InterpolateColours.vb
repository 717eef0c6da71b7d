' Holds four colour components that share one pattern. Each reads two colours, widens their A, R,
' G and B bytes to numbers, combines them channel by channel, and builds the result with
' ColourUtil.ColourFromARGB. The blend component interpolates linearly by a factor. The other
' three add, subtract or multiply the channels. All four use hidden exposure. Results outside 0 to
' 255 are not limited here and go straight to ColourFromARGB.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
Public Class Component_InterpolateColours
    Inherits GH_Component

    Public Sub New()
        MyBase.New("混合色彩", "BlendCol", _
                   "Interpolate (blend) between two colours.", _
                   "Vector", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddColourParameter("Colour A", "A", "First colour", GH_ParamAccess.item)
        pManager.AddColourParameter("Colour B", "B", "Second colour", GH_ParamAccess.item)
        pManager.AddNumberParameter("系数", "F", "插值系数", GH_ParamAccess.item, 0.5)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddColourParameter("色彩", "C", "Interpolated colour", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim colA As GH_Colour = Nothing
        Dim colB As GH_Colour = Nothing
        Dim factor As GH_Number = Nothing

        ' All three inputs are required; if any one is missing, no colour is produced.
        If (DA.GetData(0, colA) AndAlso _
            DA.GetData(1, colB) AndAlso _
            DA.GetData(2, factor)) Then

            ' Only the factor's validity is checked; the two colours are used as retrieved.
            If (factor.IsValid) Then

                ' The channels are held as Int32 so that differences such as (a2 - a1) can go
                ' negative without byte underflow.
                Dim a1, r1, g1, b1 As Int32
                a1 = colA.Value.A
                r1 = colA.Value.R
                g1 = colA.Value.G
                b1 = colA.Value.B

                Dim a2, r2, g2, b2 As Int32
                a2 = colB.Value.A
                r2 = colB.Value.R
                g2 = colB.Value.G
                b2 = colB.Value.B


                Dim aF, rF, gF, bF As Int32
                ' Linear interpolation per channel: a factor of 0 gives colour A, 1 gives colour
                ' B, and 0.5 gives the midpoint. For example, red 200 and 100 at 0.5 gives 200 +
                ' 0.5 × (−100) = 150. Factors outside 0 to 1 extrapolate: a factor of 2 gives 0.
                ' Convert.ToInt32 rounds halves to even, so 100.5 becomes 100.
                aF = Convert.ToInt32(a1 + factor.Value * (a2 - a1))
                rF = Convert.ToInt32(r1 + factor.Value * (r2 - r1))
                gF = Convert.ToInt32(g1 + factor.Value * (g2 - g1))
                bF = Convert.ToInt32(b1 + factor.Value * (b2 - b1))

                ' When the factor lies outside 0 to 1, channels may fall outside 0 to 255; they
                ' are handed to ColourFromARGB unchanged.
                DA.SetData(0, ColourUtil.ColourFromARGB(aF, rF, gF, bF))
            End If
        End If


    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' Hidden exposure keeps this component off the toolbar while saved files can still
            ' load it.
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' This GUID identifies the component in saved documents, so changing it would stop
            ' existing files from finding it.
            Return New Guid("{8B4DA37D-1124-436a-9DE2-952E4224A220}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.InterpolateColours_24x24
        End Get
    End Property
End Class


'====================================================================================

''' <summary>
''' An obsolete colour addition component.
''' </summary>
Public Class Component_ColourAddition_OBSOLETE
    Inherits GH_Component
    Public Sub New()
        MyBase.New("加法", "Add", _
                   "Perform colour addition.", _
                   "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddColourParameter("Colour A", "A", "First colour", GH_ParamAccess.item)
        pManager.AddColourParameter("Colour B", "B", "Second colour", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim colA As GH_Colour = Nothing
        Dim colB As GH_Colour = Nothing

        If (DA.GetData(0, colA) AndAlso _
            DA.GetData(1, colB)) Then

            Dim a1, r1, g1, b1 As Int32
            a1 = colA.Value.A
            r1 = colA.Value.R
            g1 = colA.Value.G
            b1 = colA.Value.B

            Dim a2, r2, g2Res, b2 As Int32
            a2 = colB.Value.A
            r2 = colB.Value.R
            g2Res = colB.Value.G
            b2 = colB.Value.B


            Dim aF, rF, gF, bF As Int32
            ' Channel sums can reach 510; for example, red 200 plus 100 gives 300, which is passed
            ' on unclamped.
            aF = (a1 + a2)
            rF = (r1 + r2)
            gF = (g1 + g2Res)
            bF = (b1 + b2)


            DA.SetData(0, ColourUtil.ColourFromARGB(aF, rF, gF, bF))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{60327CA4-C548-40e6-A11F-3C6759582F13}")
        End Get
    End Property
End Class

''' <summary>
''' An obsolete colour subtraction component.
''' </summary>
Public Class Component_SubtractColours_OBSOLETE
    Inherits GH_Component
    Public Sub New()
        MyBase.New("减法", "Sub", _
                   "Perform colour subtraction.", _
                   "Vector", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddColourParameter("Colour A", "A", "First colour", GH_ParamAccess.item)
        pManager.AddColourParameter("Colour B", "B", "Second colour", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim colA As GH_Colour = Nothing
        Dim colB As GH_Colour = Nothing

        If (DA.GetData(0, colA) AndAlso _
            DA.GetData(1, colB)) Then

            Dim a1, r1, g1, b1 As Int32
            a1 = colA.Value.A
            r1 = colA.Value.R
            g1 = colA.Value.G
            b1 = colA.Value.B

            Dim a2, r2, g2, b2 As Int32
            a2 = colB.Value.A
            r2 = colB.Value.R
            g2 = colB.Value.G
            b2 = colB.Value.B


            Dim aF, rF, gF, bF As Int32
            ' Differences can go negative; for example, 50 minus 120 gives −70, which is passed on
            ' as is.
            aF = (a1 - a2)
            rF = (r1 - r2)
            gF = (g1 - g2)
            bF = (b1 - b2)


            DA.SetData(0, ColourUtil.ColourFromARGB(aF, rF, gF, bF))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{0C80D9C0-D8B3-4817-B8E1-6214D443704B}")
        End Get
    End Property
End Class

''' <summary>
''' An obsolete colour multiplication component.
''' </summary>
Public Class Component_MultiplyColours_OBSOLETE
    Inherits GH_Component
    Public Sub New()
        MyBase.New("乘法", "Mul", _
                   "Perform colour multiplication.", _
                   "Vector", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddColourParameter("Colour A", "A", "First colour", GH_ParamAccess.item)
        pManager.AddColourParameter("Colour B", "B", "Second colour", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub



    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim colA As GH_Colour = Nothing
        Dim colB As GH_Colour = Nothing

        If (DA.GetData(0, colA) AndAlso _
            DA.GetData(1, colB)) Then


            ' Multiplication works in the normalised range: each channel is divided by 255 before
            ' the product is taken. For example, 255 and 128 give 1.0 × 0.502 ≈ 0.502.
            Dim normalize As Double = 1.0 / 255.0

            Dim aF, rF, gF, bF As Double
            aF = normalize * colA.Value.A * (normalize * colB.Value.A)
            rF = normalize * colA.Value.R * (normalize * colB.Value.R)
            gF = normalize * colA.Value.G * (normalize * colB.Value.G)
            bF = normalize * colA.Value.B * (normalize * colB.Value.B)

            ' These are Double values in 0 to 1, because both factors of each product lie in that
            ' range. The other components pass Int32 channel values here instead.
            DA.SetData(0, ColourUtil.ColourFromARGB(aF, rF, gF, bF))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{035BF8A7-B9E0-4e37-B031-4567BC60D047}")
        End Get
    End Property
End Class
End Namespace
