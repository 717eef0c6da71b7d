' Registers a Grasshopper upgrade from the hidden Component_Weave_OBSOLETE to Component_Weave,
' identified by their component ids. Upgrade checks that the old object is a component, then
' passes it with the UpgradeTo id to GH_UpgradeUtil.SwapComponents. The result of that call is
' returned as the replacement object.
Namespace ArrayComponents
    Public Class Upgrade_WeaveComponent
        Implements Grasshopper.Kernel.IGH_UpgradeObject

        Public ReadOnly Property UpgradeFrom() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeFrom
            Get
                ' Must match Component_Weave_OBSOLETE.ComponentGuid.
                Return New System.Guid("{160C1DF2-E2E8-48e5-B538-F2D6981007E3}")
            End Get
        End Property

        Public ReadOnly Property UpgradeTo() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeTo
            Get
                ' Must match Component_Weave.ComponentGuid.
                Return New System.Guid("{50FACCBD-9C92-4175-A5FA-D65E36013DB6}")
            End Get
        End Property

        Public ReadOnly Property Version() As System.DateTime Implements Grasshopper.Kernel.IGH_UpgradeObject.Version
            Get
                Return New System.DateTime(2011, 12, 5, 21, 0, 0)
            End Get
        End Property

        Public Function Upgrade(ByVal target As Grasshopper.Kernel.IGH_DocumentObject, ByVal document As Grasshopper.Kernel.GH_Document) As Grasshopper.Kernel.IGH_DocumentObject Implements Grasshopper.Kernel.IGH_UpgradeObject.Upgrade
            Dim tc As Grasshopper.Kernel.IGH_Component = TryCast(target, Grasshopper.Kernel.IGH_Component)
            ' Returns Nothing when the target is not a component, so no replacement is produced.
            If tc Is Nothing Then Return Nothing

            Return Grasshopper.Kernel.GH_UpgradeUtil.SwapComponents(tc, UpgradeTo)
        End Function
    End Class
End Namespace
