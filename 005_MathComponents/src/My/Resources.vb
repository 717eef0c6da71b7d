Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The part's icons, backed by My/Resources.resx.</summary>
    Friend Module Resources

        ''' <summary>
        ''' Created lazily by the ResourceManager property and reused after that; nothing else in
        ''' this module assigns it.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager
        ''' <summary>
        ''' Nothing in this module assigns this, so it stays Nothing and each GetObject call below
        ''' uses the thread's current UI culture.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' Every icon property reads through this property, so the first icon request builds the
        ''' manager and later ones reuse it.
        ''' </summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The Nothing check is the only guard: the manager is created once on first use
                ' and never replaced.
                If resourceMan Is Nothing Then
                    ' The base name plus the assembly locate the embedded
                    ' "MathComponents.Resources.resources" stream. If the root namespace or the
                    ' resx name changes without updating this string, lookups throw
                    ' MissingManifestResourceException when they run, not at build time.
                    resourceMan = New Global.System.Resources.ResourceManager("MathComponents.Resources", GetType(Resources).Assembly)
                End If
                ' Returns the cached manager; callers never see Nothing here.
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Property name and resource key are identical in every property of this module, so
        ''' renaming one without the other breaks only that lookup.
        ''' </summary>
        Friend ReadOnly Property AHSL_24x24() As Global.System.Drawing.Bitmap
            Get
                ' GetObject returns Object, and Option Strict On requires this explicit CType. A
                ' missing key yields Nothing, which CType passes through as a Nothing Bitmap; an
                ' entry of another type throws InvalidCastException.
                Return CType(ResourceManager.GetObject("AHSL_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Follows the same lookup as AHSL_24x24; only the key string differs.
        ''' </summary>
        Friend ReadOnly Property AHSV_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AHSV_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Keys are matched exactly, so "ARGB_24x24" and "ARGB_Fractional_24x24" below are separate
        ''' resources and neither serves as a fallback for the other.
        ''' </summary>
        Friend ReadOnly Property ARGB_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ARGB_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARGB_Fractional_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key keeps its inner underscore; removing it would make the lookup miss and
                ' return Nothing.
                Return CType(ResourceManager.GetObject("ARGB_Fractional_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Absolute_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Lookup is case-sensitive by default, so the capital A here must match the resx
                ' entry name exactly.
                Return CType(ResourceManager.GetObject("Absolute_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Addition_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Addition_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArcCosine_24x24() As Global.System.Drawing.Bitmap
            Get
                ' If the resx entry is missing, the getter returns Nothing rather than throwing,
                ' and callers receive no icon.
                Return CType(ResourceManager.GetObject("ArcCosine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArcSine_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ArcSine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArcTangent_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Same lazy manager, same culture as every other getter here.
                Return CType(ResourceManager.GetObject("ArcTangent_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Average_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Average_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BlurNumbers_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The whole lookup is a name-to-object fetch; no drawing or resizing takes place
                ' here.
                Return CType(ResourceManager.GetObject("BlurNumbers_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BooleanSplit_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BooleanSplit_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BoxPlot_24x24() As Global.System.Drawing.Bitmap
            Get
                ' A stored entry that is not a Bitmap would throw on the cast here rather than
                ' return Nothing.
                Return CType(ResourceManager.GetObject("BoxPlot_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CMYK_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CMYK_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Calendar_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The lookup goes through the shared manager, so the first call among all these
                ' getters pays the cost of creating it.
                Return CType(ResourceManager.GetObject("Calendar_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CarthesianProduct_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key is spelled exactly as the resx entry; changing the spelling on either
                ' side alone makes the getter return Nothing.
                Return CType(ResourceManager.GetObject("CarthesianProduct_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CieLAB_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "CieLAB_24x24" and "CieLCH_24x24" differ only in their last letters; the exact
                ' match keeps them apart.
                Return CType(ResourceManager.GetObject("CieLAB_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CieLCH_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CieLCH_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CoSecant_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Capital S in "CoSecant" is part of the key and must stay as written.
                Return CType(ResourceManager.GetObject("CoSecant_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CoTangent_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CoTangent_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CombineDateTime_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Culture is not fixed here, so a satellite resource set for the current UI
                ' culture could supply this entry if one exists.
                Return CType(ResourceManager.GetObject("CombineDateTime_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComplexArgument_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The three Complex keys that follow are looked up one by one; no prefix search is
                ' involved.
                Return CType(ResourceManager.GetObject("ComplexArgument_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComplexConjugate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComplexConjugate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComplexModulus_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComplexModulus_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Compose2DIntervalNumeric_24x24() As Global.System.Drawing.Bitmap
            Get
                ' This key and the next one share a prefix, but only an exact match is returned,
                ' so each needs its own resx entry.
                Return CType(ResourceManager.GetObject("Compose2DIntervalNumeric_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Compose2DInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                ' See the note on Compose2DIntervalNumeric_24x24; this is the plain variant's own
                ' key.
                Return CType(ResourceManager.GetObject("Compose2DInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComposeComplex_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComposeComplex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComposeDateCalendar_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "ComposeDateCalendar_24x24" and "ComposeDate_24x24" below are distinct entries;
                ' the longer name does not fall back to the shorter one.
                Return CType(ResourceManager.GetObject("ComposeDateCalendar_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComposeDate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComposeDate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComposeInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComposeInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ComposeTime_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ComposeTime_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ConsecutiveIntervals_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The getter carries no state of its own; every call goes back to the shared
                ' ResourceManager.
                Return CType(ResourceManager.GetObject("ConsecutiveIntervals_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CoordinateBounds_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CoordinateBounds_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cosine_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cosine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CreateMatrix_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Same cast rule: a missing key gives Nothing, and a non-Bitmap entry throws.
                Return CType(ResourceManager.GetObject("CreateMatrix_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CreateShader_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CreateShader_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CreateTimeSmooth_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CreateTimeSmooth_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CrossReference_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key string is the only thing that changes from one property to the next.
                Return CType(ResourceManager.GetObject("CrossReference_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CubeRoot_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CubeRoot_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cube_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Cube_24x24" and "CubeRoot_24x24" above are matched in full, so neither can
                ' stand in for the other.
                Return CType(ResourceManager.GetObject("Cube_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CullIndex_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CullIndex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CullNth_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CullNth_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CullPattern_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The three Cull keys are independent entries in the resx.
                Return CType(ResourceManager.GetObject("CullPattern_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataTreeBranch_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataTreeBranch_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataTreeItem_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataTreeItem_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataTreeStatistics_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Resolves through the current UI culture because resourceCulture is never set in
                ' this module.
                Return CType(ResourceManager.GetObject("DataTreeStatistics_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DateRange_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DateRange_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Decompose2DIntervalNumeric_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Paired with Compose2DIntervalNumeric_24x24 in naming only; the two lookups are
                ' unrelated in code.
                Return CType(ResourceManager.GetObject("Decompose2DIntervalNumeric_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Decompose2DInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Decompose2DInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DecomposeComplex_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DecomposeComplex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DecomposeDate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DecomposeDate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DecomposeInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DecomposeInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DecomposeMatrix_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Like every getter here, this one fails late: a bad key shows up only when the
                ' property is read.
                Return CType(ResourceManager.GetObject("DecomposeMatrix_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DegreesToRadians_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DegreesToRadians_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DisjointSets_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key must match the resx entry name character for character, including case.
                Return CType(ResourceManager.GetObject("DisjointSets_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Divide2DInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Divide2DInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DivideInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "DivideInterval_24x24" and "Divide2DInterval_24x24" above are separate keys with
                ' no shared fallback.
                Return CType(ResourceManager.GetObject("DivideInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Division_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Division_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DomainIncludes_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DomainIncludes_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Duplicate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Duplicate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Duplicate_Safe_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Duplicate_Safe_24x24" is its own entry; it does not default to
                ' "Duplicate_24x24" when missing.
                Return CType(ResourceManager.GetObject("Duplicate_Safe_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Entwine_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Entwine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Epsilon_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Reads through the same shared manager, created on first use.
                Return CType(ResourceManager.GetObject("Epsilon_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Equality_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Equality_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Expression_24x24() As Global.System.Drawing.Bitmap
            Get
                ' A missing entry returns Nothing here, so callers should not assume an image is
                ' present.
                Return CType(ResourceManager.GetObject("Expression_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Extremes_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Extremes_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Factorial_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Factorial_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fibonacci_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key is taken exactly as written; the lookup does no normalization.
                Return CType(ResourceManager.GetObject("Fibonacci_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FindInterval_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FindInterval_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FindKeyValue_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FindKeyValue_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FindNearestMember_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The same lookup and cast as the other getters; only the name differs.
                Return CType(ResourceManager.GetObject("FindNearestMember_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FormatString_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FormatString_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InsertItem_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("InsertItem_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IntegerDivision_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IntegerDivision_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Internal_Icon_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Internal_Icon_24x24" keeps its inner underscore as part of the key.
                Return CType(ResourceManager.GetObject("Internal_Icon_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InterpolateColours_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("InterpolateColours_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InterpolateTime_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The exact key is needed; "InterpolateColours_24x24" above has no effect on this
                ' lookup.
                Return CType(ResourceManager.GetObject("InterpolateTime_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InvertMatrix_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("InvertMatrix_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IsNull_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IsNull_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ItemIndex_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "ItemIndex", "ListIndex" and "MemberIndex" are three separate keys with their
                ' own entries.
                Return CType(ResourceManager.GetObject("ItemIndex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ItemReplace_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ItemReplace_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Jitter_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Jitter_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property JoinStrings_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("JoinStrings_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LargerThan_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LargerThan_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LehvensteinDistance_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key is spelled exactly as stored; changing the spelling on only one side
                ' makes this getter return Nothing.
                Return CType(ResourceManager.GetObject("LehvensteinDistance_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListIndex_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ListIndex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListLength_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ListLength_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListReverse_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ListReverse_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListShift_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ListShift_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListSplit_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ListSplit_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListSubSet_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "ListSubSet_24x24" and "SubSet_24x24" further down are matched in full and stay
                ' independent.
                Return CType(ResourceManager.GetObject("ListSubSet_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LogarithmNBase_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LogarithmNBase_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logarithm_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Logarithm_24x24" and "LogarithmNBase_24x24" above differ after a shared prefix;
                ' only exact matches count.
                Return CType(ResourceManager.GetObject("Logarithm_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LongestList_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LongestList_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MassAddition_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MassAddition_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MassMultiplication_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MassMultiplication_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MatchString_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MatchString_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other keys, this one has no "_24x24" suffix, so nothing in its name states
        ''' the image size; the key must still match the resx entry exactly.
        ''' </summary>
        Friend ReadOnly Property MathComponentsLibrary() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MathComponentsLibrary", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MatrixSwapColumns_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MatrixSwapColumns_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MatrixSwapRows_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MatrixSwapRows_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Maximum_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Maximum_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MemberIndex_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MemberIndex_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MergeValid_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "MergeValid_24x24" and "Merge_24x24" are separate entries.
                Return CType(ResourceManager.GetObject("MergeValid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Merge_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Merge_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Minimum_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Minimum_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Modulus_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Modulus_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Multiplication_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Multiplication_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NANDGate_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key keeps its capitalization; a case mismatch returns Nothing under the
                ' default lookup.
                Return CType(ResourceManager.GetObject("NANDGate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NORGate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NORGate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NaturalLogarithm_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NaturalLogarithm_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Negative_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Negative_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NumberSequence_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NumberSequence_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NumericBounds_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "NumericBounds_24x24" and "CoordinateBounds_24x24" share a suffix but are looked
                ' up independently.
                Return CType(ResourceManager.GetObject("NumericBounds_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OneOverX_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OneOverX_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PartitionList_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PartitionList_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PathCompose_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PathCompose_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PathDecompose_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PathDecompose_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PhiConstant_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Each constant-named getter below goes through the same lookup with its own key.
                Return CType(ResourceManager.GetObject("PhiConstant_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PiConstant_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PiConstant_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PowerOfTen_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PowerOfTen_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Power_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Power_24x24", "PowerOfTen_24x24" and "TwoPower_24x24" are three distinct keys.
                Return CType(ResourceManager.GetObject("Power_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RadiansToDegrees_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RadiansToDegrees_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RandomReduce_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RandomReduce_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Random_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Random_24x24" and the next key are separate entries; neither is a fallback for
                ' the other.
                Return CType(ResourceManager.GetObject("Random_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Random_Safe__24x24() As Global.System.Drawing.Bitmap
            Get
                ' The doubled underscore before "24x24" is part of the key, so it must stay as
                ' written to match the resx entry.
                Return CType(ResourceManager.GetObject("Random_Safe__24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Range_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Range_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RelativeDifference_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RelativeDifference_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RelativeItem2_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "RelativeItem2_24x24" is a separate entry from "RelativeItem_24x24"; the
                ' trailing digit matters to the match.
                Return CType(ResourceManager.GetObject("RelativeItem2_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RelativeItem_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RelativeItem_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RemapNumbers_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RemapNumbers_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RemoveConsecutive_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The same shared manager and cast rule apply here.
                Return CType(ResourceManager.GetObject("RemoveConsecutive_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Repeat_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Repeat_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReplaceMember_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ReplaceMember_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReplaceNulls_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The getter returns whatever the current UI culture resolves for this key, or
                ' Nothing if none does.
                Return CType(ResourceManager.GetObject("ReplaceNulls_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReplaceString_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ReplaceString_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Round_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Round_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Secant_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Secant_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sequence_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sequence_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Series_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Series_24x24" and "Sequence_24x24" above are independent keys.
                Return CType(ResourceManager.GetObject("Series_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SetDifference_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SetDifference_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SetIntersection_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SetIntersection_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SetMajority_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Every Set-named key is looked up on its own; they share nothing but the manager.
                Return CType(ResourceManager.GetObject("SetMajority_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SetUnion_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SetUnion_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SiftPattern_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SiftPattern_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Similarity_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Similarity_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sinc_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Sinc_24x24" and "Sine_24x24" differ by one letter; the exact match keeps them
                ' apart.
                Return CType(ResourceManager.GetObject("Sinc_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sine_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SmallerThan_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SmallerThan_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SortString_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SortString_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sort_24x24() As Global.System.Drawing.Bitmap
            Get
                ' "Sort_24x24" and "SortString_24x24" above are separate entries.
                Return CType(ResourceManager.GetObject("Sort_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SplitAHSL_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SplitAHSL_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SplitAHSV_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SplitAHSV_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SplitARGB_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The Split keys differ from "ARGB_24x24" and the others near the top by their
                ' prefix, so each needs its own resx entry.
                Return CType(ResourceManager.GetObject("SplitARGB_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SquareRoot_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SquareRoot_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Square_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Square_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stack_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The lookup is the same as in every other getter; only the key string differs.
                Return CType(ResourceManager.GetObject("Stack_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringCasing_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StringCasing_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringConcatenation_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StringConcatenation_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringLength_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Each String-named getter has its own key; none shares an entry.
                Return CType(ResourceManager.GetObject("StringLength_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringSplit_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StringSplit_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringToChars_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StringToChars_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringTrim_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StringTrim_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SubSet_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SubSet_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SubString_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SubString_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Subtraction_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Same late-failing lookup: a missing entry shows up only as Nothing when the
                ' property is read.
                Return CType(ResourceManager.GetObject("Subtraction_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SymmetricDifference_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SymmetricDifference_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tangent_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tangent_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TernaryMajorityVote_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The key is matched in full, including case.
                Return CType(ResourceManager.GetObject("TernaryMajorityVote_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TransposeMatrix_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TransposeMatrix_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TwoPower_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TwoPower_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VariantParameter_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Reads through the shared manager created on first use.
                Return CType(ResourceManager.GetObject("VariantParameter_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Weave_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Weave_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WeightedAverage_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WeightedAverage_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property XNORGate_24x24() As Global.System.Drawing.Bitmap
            Get
                ' The capital letters are part of the key and must match the resx entry.
                Return CType(ResourceManager.GetObject("XNORGate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property XYZColor_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("XYZColor_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eConstant_24x24() As Global.System.Drawing.Bitmap
            Get
                ' This key starts with a lowercase "e", and the default case-sensitive lookup
                ' requires that exact casing.
                Return CType(ResourceManager.GetObject("eConstant_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ePower_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Like "eConstant_24x24", this key starts with a lowercase "e"; the position of
                ' these properties in the module has no effect on lookup.
                Return CType(ResourceManager.GetObject("ePower_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
