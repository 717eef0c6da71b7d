' Creates points from three numeric coordinates and keeps an older point component loadable by
' upgrading it. The current component builds a world-space point, while the older one also had a
' hidden plane input and placed the coordinates in that plane. The upgrader inspects that plane
' input. It replaces the old component with the current one when the plane can only be WorldXY,
' and otherwise with Component_PointOriented, carrying the plane across.
Imports System
Imports System.Collections.Generic


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Rhino
Imports Rhino.Geometry

Namespace PointComponents
    Public Class Component_ConstructPoint : Inherits GH_Component
        Public Sub New()
            MyBase.New("构造点", "Pt", "从{xyz}坐标构造点。", "向量", "点")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            ' Each coordinate defaults to 0, so an unconnected component outputs the world origin.
            pManager.AddNumberParameter("X坐标", "X", "{x}坐标", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Y坐标", "Y", "{y}坐标", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Z坐标", "Z", "{z}坐标", GH_ParamAccess.item, 0.0)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPointParameter("点", "Pt", "点坐标", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim x As Double = Double.NaN
            Dim y As Double = Double.NaN
            Dim z As Double = Double.NaN

            If Not DA.GetData(0, x) Then Return
            If Not DA.GetData(1, y) Then Return
            If Not DA.GetData(2, z) Then Return

            ' NaN, infinite or unset coordinates produce no point for that iteration.
            If Not RhinoMath.IsValidDouble(x) Then Return
            If Not RhinoMath.IsValidDouble(y) Then Return
            If Not RhinoMath.IsValidDouble(z) Then Return

            DA.SetData(0, New Point3d(x, y, z))
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.PointFromXYZ_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{3581F42A-9592-4549-BD6B-1C0FC39D067B}")
            End Get
        End Property

        ''' <summary>
        ''' Search keyword, so typing XYZ finds this component.
        ''' </summary>
        Public Overrides ReadOnly Property Keywords() As IEnumerable(Of String)
            Get
                Return New String() {"XYZ"}
            End Get
        End Property
    End Class

#Region "构造点遗产"
    ''' <summary>
    ''' Kept so files that use its Guid still load; it is hidden from the toolbar and replaced
    ''' through Upgrader_ConstructPoint.
    ''' </summary>
    Public Class Component_ConstructPoint_OBSOLETE : Inherits GH_Component
        Public Sub New()
            MyBase.New("构造点", "Pt", "Construct a point from individual coordinates.", "向量", "点")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddNumberParameter("X坐标", "X", "{x}坐标", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Y坐标", "Y", "{y}坐标", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Z坐标", "Z", "{z}坐标", GH_ParamAccess.item, 0.0)
            pManager.AddPlaneParameter("系统", "S", "Coordinate system for point", GH_ParamAccess.item, Plane.WorldXY)

            ' The system plane input is hidden on the canvas but still takes part in solving.
            pManager.HideParameter(3)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPointParameter("点", "Pt", "点坐标", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim x As Double = Double.NaN
            Dim y As Double = Double.NaN
            Dim z As Double = Double.NaN
            Dim pl As Plane = Plane.WorldXY

            If Not DA.GetData(0, x) Then Return
            If Not DA.GetData(1, y) Then Return
            If Not DA.GetData(2, z) Then Return
            If Not DA.GetData(3, pl) Then Return

            If Not RhinoMath.IsValidDouble(x) Then Return
            If Not RhinoMath.IsValidDouble(y) Then Return
            If Not RhinoMath.IsValidDouble(z) Then Return
            If Not pl.IsValid Then Return

            ' PointAt treats the numbers as coordinates in the plane's frame. A plane with origin
            ' (1,0,0) and world axes turns x=2, y=0, z=0 into (3,0,0), and with the default
            ' WorldXY the result matches the current component.
            DA.SetData(0, pl.PointAt(x, y, z))
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' Hidden exposure keeps the component off the toolbar while it can still be loaded
                ' from files.
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.PointFromXYZ_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Must equal UpgradeFrom in Upgrader_ConstructPoint for the upgrade to find this
                ' component.
                Return New Guid("{8A5AAE11-8775-4ee5-B4FC-DB3A1BD89C2F}")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Upgrades instances of Component_ConstructPoint_OBSOLETE, found by Guid, to a replacement
    ''' chosen by what the hidden plane input holds.
    ''' </summary>
    Public Class Upgrader_ConstructPoint : Implements IGH_UpgradeObject
        Public ReadOnly Property Version() As Date Implements IGH_UpgradeObject.Version
            Get
                Return New Date(2012, 1, 9, 8, 50, 0) ' Record date/time when upgrader was created
            End Get
        End Property

        Public ReadOnly Property UpgradeFrom() As Guid Implements IGH_UpgradeObject.UpgradeFrom
            Get
                ' Guid of Component_ConstructPoint_OBSOLETE.
                Return New Guid("{8A5AAE11-8775-4ee5-B4FC-DB3A1BD89C2F}")
            End Get
        End Property

        Public ReadOnly Property UpgradeTo() As Guid Implements IGH_UpgradeObject.UpgradeTo
            Get
                ' Guid of Component_ConstructPoint, the target when the plane input can be
                ' dropped.
                Return New Guid("{3581F42A-9592-4549-BD6B-1C0FC39D067B}")
            End Get
        End Property

        Public Function Upgrade(ByVal target As IGH_DocumentObject, ByVal document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
            Dim c As Component_ConstructPoint_OBSOLETE = TryCast(target, Component_ConstructPoint_OBSOLETE)

            ' Any other object type is not upgraded.
            If c Is Nothing Then Return Nothing

            Dim safe As Boolean = True

            ' A wired plane input can carry any plane, so the plain point component cannot stand
            ' in for it.
            If c.Params.Input(3).SourceCount > 0 Then
                safe = False
            Else
                Dim pp As Param_Plane = TryCast(c.Params.Input(3), Param_Plane)

                If pp IsNot Nothing Then
                    ' More than one stored plane, or a single stored plane other than WorldXY,
                    ' means the point is placed in another frame. With no stored data, the plain
                    ' component is chosen.
                    If pp.PersistentDataCount > 1 Then
                        safe = False
                    ElseIf pp.PersistentDataCount = 1 Then
                        Dim p As Types.GH_Plane = pp.PersistentData.FirstItem(True)

                        If p IsNot Nothing AndAlso p.Value <> Plane.WorldXY Then
                            safe = False
                        End If
                    End If
                End If
            End If

            If safe Then
                Dim pt As New Component_ConstructPoint()
                ' Only X, Y and Z move across, keeping indices 0 to 2; the plane input is dropped.
                GH_UpgradeUtil.MigrateInputParameters(c, pt, New Integer() {0, 1, 2}, New Integer() {0, 1, 2})
                GH_UpgradeUtil.MigrateOutputParameters(c, pt)
                GH_UpgradeUtil.SwapComponents(c, pt, False)

                Return pt
            Else
                Dim pp As New Component_PointOriented()
                ' The plane moves to input 0 of the oriented component, and X, Y and Z shift to
                ' inputs 1 to 3.
                GH_UpgradeUtil.MigrateInputParameters(c, pp, New Integer() {0, 1, 2, 3}, New Integer() {1, 2, 3, 0})
                GH_UpgradeUtil.MigrateOutputParameters(c, pp)
                GH_UpgradeUtil.SwapComponents(c, pp, False)

                Return pp
            End If
        End Function
    End Class
#End Region
End Namespace
