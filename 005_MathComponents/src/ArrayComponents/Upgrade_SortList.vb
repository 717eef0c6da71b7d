' Upgrade rule that replaces the fixed three-list sort component, identified by the UpgradeFrom
' GUID, with the variable-input sort component identified by UpgradeTo.
Imports Grasshopper.Kernel

Namespace ArrayComponents
Public Class Upgrade_SortList : Implements IGH_UpgradeObject
    Public ReadOnly Property UpgradeFrom() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeFrom
        Get
            Return New Guid("{2B2628EA-3F43-4ce9-8435-9A045D54B5C6}")
        End Get
    End Property

    Public ReadOnly Property UpgradeTo() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeTo
        Get
            Return New Guid("{6F93D366-919F-4dda-A35E-BA03DD62799B}")
        End Get
    End Property

    Public ReadOnly Property Version() As DateTime Implements Grasshopper.Kernel.IGH_UpgradeObject.Version
        Get
            Return New Date(2011, 12, 3, 23, 0, 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for targets that are not components. Otherwise SwapComponents builds the
    ''' replacement from the UpgradeTo GUID and returns it in place of the old instance.
    ''' </summary>
    Public Function Upgrade(ByVal target As Grasshopper.Kernel.IGH_DocumentObject, ByVal document As Grasshopper.Kernel.GH_Document) As Grasshopper.Kernel.IGH_DocumentObject Implements Grasshopper.Kernel.IGH_UpgradeObject.Upgrade
        Dim icomp As IGH_Component = TryCast(target, IGH_Component)
        If icomp Is Nothing Then Return Nothing
        Return GH_UpgradeUtil.SwapComponents(icomp, UpgradeTo)
    End Function
End Class
End Namespace
