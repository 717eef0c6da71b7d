' Reports whether one data item is missing or invalid and gives a text reason, for each item in
' turn. Component_IsNullOrInvalid does the test through GH_Goo's own IsValid and IsValidWhyNot.
' Upgrade_NullInvalidComponent maps saved instances of the older tree-based component onto this
' one. It swaps the component and then adjusts the new input and outputs to match this class's
' registration.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_IsNullOrInvalid
  Inherits GH_Component

  Sub New()
    MyBase.New("空值项", "Null", "测试数据项有无空值或无效", "集合", "列表")
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("项", "I", "要测试的项", GH_ParamAccess.item)
    ' Making the input optional lets SolveInstance still run when no item arrives, so a missing
    ' item is reported instead of being skipped.
    pManager(0).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddBooleanParameter("空值标志", "N", "若True，项为空值", GH_ParamAccess.item)
    pManager.AddBooleanParameter("无效标志", "X", "若True，项无效", GH_ParamAccess.item)
    pManager.AddTextParameter("描述", "D", "对象状态的文本描述", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim valu As IGH_Goo = Nothing
    DA.GetData(0, valu)

    ' A null item counts as both null and invalid, and the description is set to a fixed text
    ' because there is no object to ask.
    If valu Is Nothing Then
      DA.SetData(0, True)
      DA.SetData(1, True)
      DA.SetData(2, "数据不存在")
      Exit Sub
    End If

    DA.SetData(0, False)
    ' For a present item, the invalid flag and the description both come from the goo object
    ' itself.
    DA.SetData(1, Not valu.IsValid)
    DA.SetData(2, valu.IsValidWhyNot)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.IsNull_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{C74EFD0E-7FE3-4c2d-8C9D-295C5672FB13}")
    End Get
  End Property
End Class

''' <summary>
''' Lets the document upgrade mechanism replace the old component's GUID (UpgradeFrom) with
''' Component_IsNullOrInvalid's GUID (UpgradeTo).
''' </summary>
Public Class Upgrade_NullInvalidComponent
  Implements IGH_UpgradeObject

  Public ReadOnly Property UpgradeFrom() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeFrom
    Get
      Return New Guid("{66FBAAE1-0FCF-4dbf-BCBA-4395D8F6A3E6}")
    End Get
  End Property
  Public ReadOnly Property UpgradeTo() As System.Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeTo
    Get
      Return New Guid("{C74EFD0E-7FE3-4c2d-8C9D-295C5672FB13}")
    End Get
  End Property
  Public ReadOnly Property Version() As Date Implements Grasshopper.Kernel.IGH_UpgradeObject.Version
    Get
      Return New Date(2011, 12, 5, 21, 4, 0)
    End Get
  End Property
  Public Function Upgrade(ByVal target As Grasshopper.Kernel.IGH_DocumentObject, ByVal document As Grasshopper.Kernel.GH_Document) As Grasshopper.Kernel.IGH_DocumentObject Implements Grasshopper.Kernel.IGH_UpgradeObject.Upgrade
    Dim component As IGH_Component = TryCast(target, IGH_Component)
    If component Is Nothing Then Return Nothing

    ' Returns Nothing when the target is not a component or the swap fails, so the caller gets no
    ' replacement object.
    Dim newcomponent As IGH_Component = GH_UpgradeUtil.SwapComponents(component, UpgradeTo)
    If newcomponent Is Nothing Then Return Nothing

    newcomponent.Params.Input(0).Optional = True
    newcomponent.Params.Input(0).Access = GH_ParamAccess.item

    ' Registers a text output with the same name, nickname and description as the third output
    ' that Component_IsNullOrInvalid declares.
    Dim err As New Grasshopper.Kernel.Parameters.Param_String()
    err.Name = "描述"
    err.NickName = "D"
    err.Description = "对象状态的文本描述"
    newcomponent.Params.RegisterOutputParam(err)
    Return newcomponent
  End Function
End Class
End Namespace
