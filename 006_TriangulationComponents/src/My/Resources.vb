Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The part's icons, backed by My/Resources.resx.</summary>
    Friend Module Resources

        ''' <summary>
        ''' Caches the single manager that every icon property reads through; it is Nothing until
        ''' the ResourceManager property is first read.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager
        ''' <summary>
        ''' Passed to every GetObject call below; while it is Nothing, each lookup resolves against
        ''' the current UI culture of the calling thread.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' Creates the manager on first read and returns the same instance afterwards, so all icon
        ''' lookups share its per-culture resource-set cache.
        ''' </summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    ' The base name must equal the name of the .resources manifest embedded in
                    ' this assembly. The constructor does not check this, so a mismatch first
                    ' shows as a MissingManifestResourceException from GetObject.
                    resourceMan = New Global.System.Resources.ResourceManager("TriangulationComponents.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Each icon property looks up its string key through the shared manager and casts the
        ''' Object result to Bitmap. The key is a literal, so renaming the property leaves the
        ''' lookup unchanged.
        ''' </summary>
        Friend ReadOnly Property Connectivity_24x24() As Global.System.Drawing.Bitmap
            Get
                ' A key with no entry makes GetObject return Nothing, which CType passes on as a
                ' Nothing Bitmap. An entry of another type throws InvalidCastException here
                ' instead.
                Return CType(ResourceManager.GetObject("Connectivity_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ConvexHull_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ConvexHull_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delaunay_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delaunay_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FacetDome_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FacetDome_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IsovistSample_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Keys match whole names only: "IsovistSample_24x24" and "Isovist_24x24" are
                ' separate entries, and neither lookup can return the other.
                Return CType(ResourceManager.GetObject("IsovistSample_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Isovist_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Isovist_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MeshSmooth_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MeshSmooth_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OcTree_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OcTree_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProjectPoint_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ProjectPoint_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Proximity2D_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Proximity2D_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Proximity3D_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Proximity3D_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property QuadTree_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("QuadTree_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SphereFit_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SphereFit_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TriangulationComponentsLibrary() As Global.System.Drawing.Bitmap
            Get
                ' This key has no size suffix, unlike the others in this module; the lookup is the
                ' same plain name match.
                Return CType(ResourceManager.GetObject("TriangulationComponentsLibrary", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Voronoi3DCell_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Voronoi3DCell_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Voronoi3D_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Voronoi3D_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VoronoiRecursive_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("VoronoiRecursive_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Voronoi_24x24() As Global.System.Drawing.Bitmap
            Get
                ' Renaming an entry in the .resx file means editing the matching string literal,
                ' or that property will start returning Nothing.
                Return CType(ResourceManager.GetObject("Voronoi_24x24", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
