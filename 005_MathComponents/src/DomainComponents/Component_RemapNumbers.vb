' Linearly remaps a number from a source interval onto a target interval, and also gives the
' result clamped to the target's range. SolveInstance reads the value and both intervals and
' handles the case where either interval has zero length. Otherwise it finds the value's relative
' position in the source and applies it to the target. RemapNumberUpgrader replaces components
' that carry its UpgradeFrom GUID with this one. It adds a second output so the replacement's
' outputs match the two that SolveInstance sets.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry


Namespace DomainComponents
Public Class Component_RemapNumbers
    Inherits GH_Component

    Public Sub New()
        MyBase.New("重映射数值", "ReMap", "将数值重映射到一个新数字区间内", "数学", "区间")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{2FCC2743-8339-4CDF-A046-A1F17439191D}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.RemapNumbers_24x24
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("值", "V", "要重映射的值", GH_ParamAccess.item)
        ' Source and target both default to 0 to 1, so with nothing else connected the value
        ' passes through unchanged.
        pManager.AddIntervalParameter("来源", "S", "来源区间", GH_ParamAccess.item, New Interval(0.0, 1.0))
        pManager.AddIntervalParameter("目标", "T", "目标区间", GH_ParamAccess.item, New Interval(0.0, 1.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("已映射", "R", "已重映射的数值", GH_ParamAccess.item)
        pManager.AddNumberParameter("已修剪", "C", "已重映射且已修剪的数值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        'Prepare base variables.
        Dim value As Double = Double.NaN
        Dim sourceInterval As Interval = Interval.Unset
        Dim targetInterval As Interval = Interval.Unset

        'Request data.
        If Not DA.GetData(0, value) Then Return
        If Not DA.GetData(1, sourceInterval) Then Return
        If Not DA.GetData(2, targetInterval) Then Return

        'Validate data.
        If Not RhinoMath.IsValidDouble(value) Then Return
        If Not targetInterval.IsValid Then Return
        If Not sourceInterval.IsValid Then Return

        'Handle singleton cases.
        If sourceInterval.IsSingleton OrElse targetInterval.IsSingleton Then
            DA.SetData(0, targetInterval.Mid)
            Return
        End If

        ' t = (value - source.Min) / source.Length
        ' value = target.Min + t * target.Length

        Dim t As Double = (value - sourceInterval.T0) / sourceInterval.Length
        value = targetInterval.T0 + t * targetInterval.Length
        DA.SetData(0, value)
        ' Clamping uses Min and Max rather than T0 and T1, so it also works for decreasing
        ' targets; value 15 on source 0 to 10 and target 100 to 200 maps to 250 and clamps to 200.
        DA.SetData(1, Math.Min(Math.Max(value, targetInterval.Min), targetInterval.Max))
    End Sub
End Class
End Namespace

Namespace DomainComponents
''' <summary>
''' A Grasshopper upgrade object that swaps components carrying the UpgradeFrom GUID for
''' Component_RemapNumbers, whose ComponentGuid equals UpgradeTo.
''' </summary>
Public Class RemapNumberUpgrader
    Implements IGH_UpgradeObject

    Public ReadOnly Property UpgradeFrom() As Guid Implements Kernel.IGH_UpgradeObject.UpgradeFrom
        Get
            Return New Guid("{FA314286-867B-41fa-A7F6-3F474197BB81}")
        End Get
    End Property

    Public ReadOnly Property UpgradeTo() As Guid Implements Kernel.IGH_UpgradeObject.UpgradeTo
        Get
            Return New Guid("{2FCC2743-8339-4CDF-A046-A1F17439191D}")
        End Get
    End Property

    Public ReadOnly Property Version() As Date Implements Kernel.IGH_UpgradeObject.Version
        Get
            Return New Date(2013, 10, 31, 14, 7, 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the target is not a component or when the swap fails.
    ''' </summary>
    Public Function Upgrade(ByVal target As IGH_DocumentObject, ByVal document As GH_Document) As IGH_DocumentObject Implements Kernel.IGH_UpgradeObject.Upgrade
        Dim original = TryCast(target, IGH_Component)
        If original Is Nothing Then Return Nothing

        'Perform default swap.
        Dim upgraded = GH_UpgradeUtil.SwapComponents(original, UpgradeTo)
        If upgraded Is Nothing Then Return Nothing

        ' The added output copies the name, nickname, description and item access of output 1 in
        ' RegisterOutputParams. This gives the swapped component the clamped result at the index
        ' SolveInstance writes to.
        Dim paramOut As New Param_Number
        paramOut.Name = "已修剪"
        paramOut.NickName = "C"
        paramOut.Description = "已重映射且已修剪的数值"
        paramOut.Access = GH_ParamAccess.item
        upgraded.Params.RegisterOutputParam(paramOut)


        Return upgraded
    End Function
End Class
End Namespace
