' Provides a hidden legacy component that gives a point's X, Y and Z coordinates in a plane, and
' an upgrader that replaces it in existing documents. The upgrader inspects the old component's
' plane input. If that input has no wires and holds at most one stored plane equal to WorldXY, the
' plane carries no information, and a Component_DeconstructPoint takes over with only the point
' input migrated. Otherwise a Component_PlaneCoordinates replaces it, because that component has
' the same point and plane inputs and X, Y, Z outputs.
Imports Grasshopper
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace PointComponents

  ''' <summary>
  ''' Documentation at: http://developer.rhino3d.com/guides/grasshopper/points-and-vectors/
  ''' </summary>
  Public Class Component_DeconstructPoint_OBSOLETE
      Inherits GH_Component

#Region " Properties "

      Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
          Return GH_Exposure.hidden
        End Get
      End Property

      Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
          Return My.Resources.PointComponents_24x24
        End Get
      End Property

      Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
          Return New Guid("{670FCDBA-DA07-4eb4-B1C1-BFA0729D767D}")
        End Get
      End Property

#End Region

    Public Sub New()
      MyBase.New("解构点", "DePoint", "将点解构成其组成部分。", "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "连入点", GH_ParamAccess.item)
      pManager.AddPlaneParameter("系统", "S", "本地坐标系", GH_ParamAccess.item, Plane.WorldXY)
      pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("X坐标", "X", "点{x}坐标", GH_ParamAccess.item)
      pManager.AddNumberParameter("Y坐标", "Y", "点{y}坐标", GH_ParamAccess.item)
      pManager.AddNumberParameter("Z坐标", "Z", "点{z}坐标", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)

      Dim pt As Point3d = Point3d.Unset
      Dim plane As Plane = Plane.WorldXY
      If Not DA.GetData(0, pt) Then Return
      If Not DA.GetData(1, plane) Then Return
      ' An invalid point or plane leaves all three outputs empty for this iteration.
      If Not pt.IsValid Then Return
      If Not plane.IsValid Then Return

      ' Easy part
      Dim x As Double, y As Double
      Dim z As Double
      ' ClosestParameter projects the point onto the plane and returns its coordinates along the
      ' plane's X and Y axes. DistanceTo gives the signed distance along the plane normal. For
      ' example, on WorldXY the point (3,4,5) yields 3, 4 and 5.
      plane.ClosestParameter(pt, x, y)
      z = plane.DistanceTo(pt)

      DA.SetData(0, x)
      DA.SetData(1, y)
      DA.SetData(2, z)

    End Sub

  End Class


  Public Class Upgrader_DeconstructPoint
    Implements IGH_UpgradeObject

    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        ' This GUID matches the obsolete component's ComponentGuid, which is how the upgrader is
        ' tied to that component.
        Return New Guid("{670FCDBA-DA07-4eb4-B1C1-BFA0729D767D}")
      End Get
    End Property
    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{9ABAE6B7-FA1D-448c-9209-4A8155345841}")
      End Get
    End Property
    Public ReadOnly Property Version As DateTime Implements IGH_UpgradeObject.Version
      Get
        Return New DateTime(2013, 4, 25, 14, 48, 0)
      End Get
    End Property

    ''' <summary>
    ''' Returns the replacement object, or Nothing when the target is not the obsolete component.
    ''' </summary>
    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade

      Dim ob = TryCast(target, Component_DeconstructPoint_OBSOLETE)
      If ob Is Nothing Then Return Nothing

      ' local_plane stays True only if the plane input adds nothing beyond the WorldXY default, so
      ' the simpler replacement gives the same result.
      Dim local_plane As Boolean = True
      ' A wired plane input could supply any plane at runtime, so the plane-aware replacement is
      ' required.
      If ob.Params.Input(1).SourceCount > 0 Then
        local_plane = False
      Else
        Dim local_param = TryCast(ob.Params.Input(1), Kernel.Parameters.Param_Plane)
        If local_param IsNot Nothing Then
          ' More than one stored plane cannot collapse to the WorldXY default.
          If local_param.PersistentDataCount > 1 Then
            local_plane = False
          ElseIf local_param.PersistentDataCount = 1 Then
            ' FirstItem(True) skips null entries. A single stored plane that differs from WorldXY
            ' still needs the plane-aware replacement.
            Dim local_moniker = local_param.PersistentData.FirstItem(True)
            If local_moniker IsNot Nothing Then
              If local_moniker.Value <> Plane.WorldXY Then
                local_plane = False
              End If
            End If
          End If
        End If
      End If

      If local_plane Then
        Dim comp = New Component_DeconstructPoint()
        ' Only point input 0 is carried over, to input 0. The plane input is dropped because it
        ' only ever held WorldXY.
        GH_UpgradeUtil.MigrateInputParameters(ob, comp, {0}, {0})
        GH_UpgradeUtil.MigrateOutputParameters(ob, comp)
        GH_UpgradeUtil.SwapComponents(ob, comp, False)
        Return comp
      Else
        Dim comp = New Component_PlaneCoordinates()
        ' Both components have identical parameter layouts, so the swap is left to transfer them
        ' rather than migrating each side separately.
        GH_UpgradeUtil.SwapComponents(ob, comp, True)
        Return comp
      End If

    End Function
  End Class

End Namespace
