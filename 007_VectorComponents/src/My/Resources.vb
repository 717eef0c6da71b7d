Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The part's icons, backed by My/Resources.resx.</summary>
    Friend Module Resources

        ''' <summary>
        ''' Caches the one manager shared by all the icon properties below; it stays Nothing until
        ''' the ResourceManager property is first read, and that instance is then reused.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager
        ''' <summary>
        ''' Supplied as the culture argument of every lookup; while it is Nothing, GetObject uses
        ''' the current UI culture of the calling thread, so threads with different cultures can get
        ''' different entries when satellite resources exist.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' Lazily creates the manager on first access and hands back the cached instance after
        ''' that.
        ''' </summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    ' The base name "VectorComponents.Resources" must equal the embedded
                    ' .resources manifest name. Construction does not verify it, so a mismatch
                    ' surfaces as a MissingManifestResourceException on the first GetObject call
                    ' rather than here. GetType(Resources).Assembly ties the search to the
                    ' assembly holding this module, whichever assembly calls in.
                    resourceMan = New Global.System.Resources.ResourceManager("VectorComponents.Resources", GetType(Resources).Assembly)
                End If
                ' Returning the cached instance lets the manager keep its per-culture resource
                ' sets between calls, instead of rebuilding them for each icon.
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Each property here looks up a string key through the shared manager and casts the Object
        ''' it gets to Bitmap. The key is a literal, so renaming the property does not change what
        ''' is looked up.
        ''' </summary>
        Friend ReadOnly Property AdjustPlane_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Option Strict On rules out an implicit narrowing from Object, hence the explicit
                ' CType. A key with no entry gives Nothing, which CType passes through, so callers
                ' must allow for a Nothing icon. An entry of another type throws
                ' InvalidCastException at this cast.
                Return CType(ResourceManager.GetObject("AdjustPlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AlignPlanes_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AlignPlanes_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The match is case-sensitive because the manager's IgnoreCase stays at its default of
        ''' False; "barycentricpoint_24x24" would find nothing.
        ''' </summary>
        Friend ReadOnly Property BarycentricPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BarycentricPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The "_64x64" suffix is only part of the key string. GetObject does no size matching or
        ''' scaling, and the Bitmap comes back as stored.
        ''' </summary>
        Friend ReadOnly Property BlurrySprite_64x64() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BlurrySprite_64x64", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CloudDisplay_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CloudDisplay_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Culture fallback example: under a current UI culture of de-DE, the manager tries de-DE,
        ''' then de, then the neutral resources in this assembly, and returns the first match.
        ''' </summary>
        Friend ReadOnly Property CoordinateMaskParameter_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CoordinateMaskParameter_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CullDuplicatePoints_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CullDuplicatePoints_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CurveFrame_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurveFrame_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' "CurveFramesHorizontal_24x24" shares a prefix with "CurveFrames_24x24" but is a separate
        ''' key; only whole names match, so one lookup never returns the other.
        ''' </summary>
        Friend ReadOnly Property CurveFramesHorizontal_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurveFramesHorizontal_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CurveFramesPerpendicular_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurveFramesPerpendicular_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CurveFrames_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurveFrames_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CurveHorizontalFrame_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurveHorizontalFrame_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CurvePerpendicularFrame_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CurvePerpendicularFrame_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CylindricalPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CylindricalPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Distance_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Distance_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DivideCurveLength_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DivideCurveLength_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' "DivideCurve_24x24" and "DivideCurveLength_24x24" are likewise distinct keys; a typo in
        ''' either literal yields Nothing, not the neighbouring icon.
        ''' </summary>
        Friend ReadOnly Property DivideCurve_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DivideCurve_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DivideDistance_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DivideDistance_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DivideSurface_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DivideSurface_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DotDisplay_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DotDisplay_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' This and BlurrySprite_64x64 are the two keys with a _64x64 suffix; they use the same
        ''' lookup and cast as the 24x24 icons.
        ''' </summary>
        Friend ReadOnly Property FuzzySprite_64x64() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FuzzySprite_64x64", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GenericClosestPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GenericClosestPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HexagonalGrid_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HexagonalGrid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NumbersToPoints_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NumbersToPoints_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plane3Pt_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Plane3Pt_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneClosestPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneClosestPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneComponents_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneComponents_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneCoordinates_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneCoordinates_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneFit_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneFit_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Every read runs a fresh GetObject call and cast, so code that draws this icon repeatedly
        ''' can keep the returned Bitmap instead of re-reading the property.
        ''' </summary>
        Friend ReadOnly Property PlaneFlip_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneFlip_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneLineLine_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneLineLine_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneLinePoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneLinePoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneOffset_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneOffset_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneOrigin_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneOrigin_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlanePlaneIntersection_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlanePlaneIntersection_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlanePoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlanePoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneRegion_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneRegion_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneXY_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneXY_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlaneZ_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlaneZ_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PointComponents_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PointComponents_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Friend limits these properties to code in this assembly; other assemblies cannot reach
        ''' the icons through this module.
        ''' </summary>
        Friend ReadOnly Property PointFromXYZ_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PointFromXYZ_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PointSetCPMultiple_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PointSetCPMultiple_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PointSetCP_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PointSetCP_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PointsToNumbers_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PointsToNumbers_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PolarPointReverse_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PolarPointReverse_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PolarPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PolarPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Populate2D_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Populate2D_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Populate3D_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Populate3D_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RadialGrid_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RadialGrid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RectangularGrid_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RectangularGrid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RotatePlane_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RotatePlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Adding an icon takes a .resx entry and a property whose literal matches the entry name
        ''' exactly; the module finds nothing on its own.
        ''' </summary>
        Friend ReadOnly Property SolarIncidence_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SolarIncidence_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SortAlongCurve_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SortAlongCurve_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SortPoints_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SortPoints_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SphericalDistribution_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SphericalDistribution_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SquareGrid_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SquareGrid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StraightenPlane_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StraightenPlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SurfaceFrames_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SurfaceFrames_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TriangularGrid_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TriangularGrid_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TriplePlaneIntersection_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TriplePlaneIntersection_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Tracing one read: the getter fetches the cached manager, calls
        ''' GetObject("UnitVectorX_24x24", Nothing), walks the current UI culture chain down to the
        ''' neutral resources, and casts the result.
        ''' </summary>
        Friend ReadOnly Property UnitVectorX_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UnitVectorX_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UnitVectorY_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UnitVectorY_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UnitVectorZ_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UnitVectorZ_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Vector2Pt_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Vector2Pt_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorAddition_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorAddition_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorAmplitude_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorAmplitude_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorAngle_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorAngle_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' This key carries no size suffix, unlike most keys here, but is looked up the same way.
        ''' </summary>
        Friend ReadOnly Property VectorComponentsLibrary() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorComponentsLibrary", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorComponents_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorComponents_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorCrossProduct_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorCrossProduct_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDisplay2_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDisplay2_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The three menu icons use a "_20x20" suffix; as with the other suffixes, the code reads
        ''' it only as part of the name.
        ''' </summary>
        Friend ReadOnly Property VectorDisplayDefaultSizeMenuIcon_20x20() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDisplayDefaultSizeMenuIcon_20x20", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDisplayRelativeSizeMenuIcon_20x20() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDisplayRelativeSizeMenuIcon_20x20", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDisplayScreenSizeMenuIcon_20x20() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDisplayScreenSizeMenuIcon_20x20", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDisplay_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDisplay_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDivide_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDivide_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorDotProduct_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorDotProduct_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' A missing manifest fails the first lookup made through any property, not only this one,
        ''' because they all share the same manager.
        ''' </summary>
        Friend ReadOnly Property VectorFromXYZ_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorFromXYZ_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorLength_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorLength_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorMassAddition_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorMassAddition_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorMultiply_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorMultiply_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorReverse_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorReverse_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorRotate_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorRotate_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VectorUnitize_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VectorUnitize_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The keys for the XY, XZ and YZ world planes differ only in the axis letters, so a
        ''' swapped letter in one literal quietly returns another plane's icon.
        ''' </summary>
        Friend ReadOnly Property WorldXYPlane_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WorldXYPlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WorldXZPlane_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WorldXZPlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' Renaming an entry in the .resx file means editing the matching literal, or this property
        ''' starts returning Nothing.
        ''' </summary>
        Friend ReadOnly Property WorldYZPlane_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WorldYZPlane_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
