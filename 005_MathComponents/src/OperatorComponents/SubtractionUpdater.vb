' Registers an upgrade that replaces components carrying the UpgradeFrom Guid with
' Component_VariableSubtraction, whose ComponentGuid is UpgradeTo. The swap is done by
' GH_UpgradeUtil.SwapComponents. A target that is not a component yields Nothing.
Imports Grasshopper.Kernel
Namespace OperatorComponents
Public Class SubtractionUpdater
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
        Get
            Return New Date(2017, 6, 24)
        End Get
    End Property

    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
        Get
            Return New Guid("{2C56AB33-C7CC-4129-886C-D5856B714010}")
        End Get
    End Property

    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
        Get
            ' Matches the ComponentGuid of Component_VariableSubtraction.
            Return New Guid("{9C007A04-D0D9-48E4-9DA3-9BA142BC4D46}")
        End Get
    End Property

    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
        Dim comp As IGH_Component = TryCast(target, IGH_Component)
        ' Non-component targets return Nothing, so no replacement is made.
        If comp Is Nothing Then
            Return Nothing
        Else
            Return GH_UpgradeUtil.SwapComponents(comp, UpgradeTo)
        End If
    End Function
End Class
End Namespace
