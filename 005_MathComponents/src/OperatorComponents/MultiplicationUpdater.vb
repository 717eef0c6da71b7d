' Registers an upgrade that swaps components with the Guid of Operator_Multiplication_OBSOLETE for
' Component_VariableMultiplication, whose Guid is UpgradeTo. Upgrade delegates to
' GH_UpgradeUtil.SwapComponents and returns Nothing for targets that are not components.
Imports Grasshopper.Kernel
Namespace OperatorComponents
Public Class MultiplicationUpdater
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
        Get
            Return New Date(2017, 6, 19)
        End Get
    End Property

    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
        Get
            ' Matches the ComponentGuid of Operator_Multiplication_OBSOLETE.
            Return New Guid("{B8963BB1-AA57-476e-A20E-ED6CF635A49C}")
        End Get
    End Property

    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
        Get
            ' Matches the ComponentGuid of Component_VariableMultiplication.
            Return New Guid("{CE46B74E-00C9-43C4-805A-193B69EA4A11}")
        End Get
    End Property

    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
        Dim comp As IGH_Component = TryCast(target, IGH_Component)
        ' Only components can be swapped; Nothing means no replacement was produced.
        If comp Is Nothing Then
            Return Nothing
        Else
            Return GH_UpgradeUtil.SwapComponents(comp, UpgradeTo)
        End If
    End Function
End Class
End Namespace
