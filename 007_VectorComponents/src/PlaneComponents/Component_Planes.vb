Imports Grasshopper.Kernel

Namespace PlaneComponents
''' <summary>
''' The output keeps the world axis directions; only the origin moves.
''' </summary>
Public Class Component_XYPlane
    Inherits GH_Component

    ''' <summary>
    ''' Grasshopper takes the component's name, nickname, description, tab and panel from these five
    ''' constructor arguments, in that order. The other two classes use the same pattern.
    ''' </summary>
    Public Sub New()
        MyBase.New("XY平面", "XY", "世界XY平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        ' The Point3d.Origin default means an unconnected input still produces a plane at (0,0,0).
        ' The output is empty only when a supplied origin cannot be read or is invalid.
        pManager.AddPointParameter("原点", "O", "平面的原点", GH_ParamAccess.item, Rhino.Geometry.Point3d.Origin)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        ' Item access on the input and the output makes SolveInstance run once per incoming point,
        ' so three origins give three planes.
        pManager.AddPlaneParameter("平面", "P", "世界XY平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        ' Starting from Unset keeps the origin invalid if GetData does not write it, so IsValid
        ' acts as a second guard behind the GetData result.
        Dim origin As Rhino.Geometry.Point3d = Rhino.Geometry.Point3d.Unset
        ' An unset or invalid origin leaves the output empty instead of producing a plane at an
        ' undefined point.
        If DA.GetData(0, origin) AndAlso origin.IsValid Then
            ' The normal is X × Y, which points along world +Z.
            DA.SetData(0, New Rhino.Geometry.Plane(origin, Rhino.Geometry.Vector3d.XAxis, Rhino.Geometry.Vector3d.YAxis))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Primary exposure places this component in the first section of its panel.
            Return GH_Exposure.primary
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.WorldXYPlane_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' This GUID identifies the component in saved definitions, so changing it would stop
            ' existing files from resolving to this class.
            Return New Guid("{17B7152B-D30D-4d50-B9EF-C9FE25576FC2}")
        End Get
    End Property
End Class

''' <summary>
''' Builds the same origin-only plane as Component_XYPlane, but the plane is spanned by the world X
''' and Z axes.
''' </summary>
Public Class Component_XZPlane
    Inherits GH_Component

    Public Sub New()
        MyBase.New("XZ平面", "XZ", "世界XZ平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("原点", "O", "平面的原点", GH_ParamAccess.item, Rhino.Geometry.Point3d.Origin)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPlaneParameter("平面", "P", "世界XZ平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        Dim origin As Rhino.Geometry.Point3d = Rhino.Geometry.Point3d.Unset
        ' This uses the same guard as the XY component, so an unreadable or invalid origin leaves
        ' the output empty.
        If DA.GetData(0, origin) AndAlso origin.IsValid Then
            ' The normal is X × Z, which points along world -Y, not +Y. Swapping the axis order
            ' would flip it.
            DA.SetData(0, New Rhino.Geometry.Plane(origin, Rhino.Geometry.Vector3d.XAxis, Rhino.Geometry.Vector3d.ZAxis))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Unlike the XY component, this combines the obscure flag with primary. It stays in
            ' the same section but is flagged as obscure.
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.WorldXZPlane_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{8CC3A196-F6A0-49ea-9ED9-0CB343A3AE64}")
        End Get
    End Property
End Class

''' <summary>
''' Builds the same plane with the world Y and Z axes. For origin (1,2,3), the plane's X axis is
''' world Y, its Y axis is world Z, and the plane sits at (1,2,3).
''' </summary>
Public Class Component_YZPlane
    Inherits GH_Component

    Public Sub New()
        MyBase.New("YZ平面", "YZ", "世界YZ平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("原点", "O", "平面的原点", GH_ParamAccess.item, Rhino.Geometry.Point3d.Origin)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPlaneParameter("平面", "P", "世界YZ平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

        Dim origin As Rhino.Geometry.Point3d = Rhino.Geometry.Point3d.Unset
        If DA.GetData(0, origin) AndAlso origin.IsValid Then
            ' The normal is Y × Z, which points along world +X.
            DA.SetData(0, New Rhino.Geometry.Plane(origin, Rhino.Geometry.Vector3d.YAxis, Rhino.Geometry.Vector3d.ZAxis))
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' These are the same exposure flags as the XZ component.
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.WorldYZPlane_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' Each of the three components has its own GUID, and the GUIDs must stay distinct so
            ' Grasshopper can tell the classes apart.
            Return New Guid("{FAD344BC-09B1-4855-A2E6-437EF5715FE3}")
        End Get
    End Property
End Class
End Namespace
