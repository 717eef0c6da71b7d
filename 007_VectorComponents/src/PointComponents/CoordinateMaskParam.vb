' Holds a single coordinate-mask value as a Grasshopper persistent parameter whose value is set
' only through its right-click menu. AppendAdditionalMenuItems builds a submenu with one item per
' mask and tags each item with its mask value. The shared handler Menu_MaskClicked reads that tag
' back, replaces the persistent data with it and triggers a new solution. Both prompt overrides
' return cancel, so no value can be entered through the standard prompt getters.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing

Imports Grasshopper.Kernel

Namespace PointComponents

    Public Class CoordinateMaskParam
        Inherits GH_PersistentParam(Of CoordinateMaskType)

        Public Sub New()
            MyBase.New(New GH_InstanceDescription("坐标掩码", "CMask", "包含一组点坐标掩码", "向量", "点"))
        End Sub

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.CoordinateMaskParameter_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' Hidden from the toolbar; components such as those in ManagePoints create this
                ' parameter themselves when they register their inputs.
                Return GH_Exposure.hidden
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{BC26BF46-E81B-429a-B168-16D50CC89BD7}")
            End Get
        End Property

        Public Overrides Sub AppendAdditionalMenuItems(menu As ToolStripDropDown)

            ' The wire display and disconnect items make sense only where wires can come in, so
            ' flag is cleared for outputs and for inputs whose attributes have no input grip.
            Dim flag As Boolean = True
            If Kind = GH_ParamKind.output Then
                flag = False
            ElseIf Not (Attributes Is Nothing) AndAlso Not (Attributes.HasInputGrip) Then
                flag = False
            End If

            If flag Then

                Menu_AppendWireDisplay(menu)
                Menu_AppendDisconnectWires(menu)
                GH_DocumentObject.Menu_AppendSeparator(menu)

            End If

            ' The mask stays Unset unless there is exactly one persistent value, so with zero or
            ' several values no submenu item is shown as checked.
            Dim mask_is_set As CoordinateMask = CoordinateMask.Unset
            If PersistentDataCount = 1 Then
                mask_is_set = PersistentData.DataItem(0).Value
            End If

            ' The submenu is enabled only while no sources are wired in, because wired data takes
            ' the place of the persistent value.
            Dim mnu_mask As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "设置掩码(&S)", Nothing, SourceCount = 0)

            ' The last argument ticks the item matching the current mask; the separators group the
            ' masks into one-axis, two-axis and three-axis sets.
            Dim mnu_mask_x As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "X", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.X)
            Dim mnu_mask_y As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "Y", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.Y)
            Dim mnu_mask_z As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "Z", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.Z)
            GH_DocumentObject.Menu_AppendSeparator(mnu_mask.DropDown)
            Dim mnu_mask_xy As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "XY", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.XY)
            Dim mnu_mask_xz As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "XZ", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.XZ)
            Dim mnu_mask_yx As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "YX", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.YX)
            Dim mnu_mask_yz As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "YZ", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.YZ)
            Dim mnu_mask_zx As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "ZX", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.ZX)
            Dim mnu_mask_zy As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "ZY", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.ZY)
            GH_DocumentObject.Menu_AppendSeparator(mnu_mask.DropDown)
            Dim mnu_mask_xyz As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "XYZ", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.XYZ)
            Dim mnu_mask_xzy As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "XZY", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.XZY)
            Dim mnu_mask_yxz As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "YXZ", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.YXZ)
            Dim mnu_mask_yzx As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "YZX", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.YZX)
            Dim mnu_mask_zxy As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "ZXY", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.ZXY)
            Dim mnu_mask_zyx As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(mnu_mask.DropDown, "ZYX", AddressOf Menu_MaskClicked, True, mask_is_set = CoordinateMask.ZYX)
            ' Each Tag carries the mask so that one shared click handler can tell the items apart;
            ' an item without a CoordinateMask tag is ignored by Menu_MaskClicked.
            mnu_mask_x.Tag = CoordinateMask.X
            mnu_mask_y.Tag = CoordinateMask.Y
            mnu_mask_z.Tag = CoordinateMask.Z
            mnu_mask_xy.Tag = CoordinateMask.XY
            mnu_mask_xz.Tag = CoordinateMask.XZ
            mnu_mask_yx.Tag = CoordinateMask.YX
            mnu_mask_yz.Tag = CoordinateMask.YZ
            mnu_mask_zx.Tag = CoordinateMask.ZX
            mnu_mask_zy.Tag = CoordinateMask.ZY
            mnu_mask_xyz.Tag = CoordinateMask.XYZ
            mnu_mask_xzy.Tag = CoordinateMask.XZY
            mnu_mask_yxz.Tag = CoordinateMask.YXZ
            mnu_mask_yzx.Tag = CoordinateMask.YZX
            mnu_mask_zxy.Tag = CoordinateMask.ZXY
            mnu_mask_zyx.Tag = CoordinateMask.ZYX

            GH_DocumentObject.Menu_AppendSeparator(menu)

            Menu_AppendDestroyPersistent(menu)
            Menu_AppendInternaliseData(menu)
            Menu_AppendExtractParameter(menu)

        End Sub
        Private Sub Menu_MaskClicked(sender As Object, e As EventArgs)

            ' Any sender that is not a menu item carrying a CoordinateMask tag ends the handler
            ' without changing anything.
            Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
            If item Is Nothing Then Return
            If item.Tag Is Nothing Then Return
            If Not TypeOf item.Tag Is CoordinateMask Then Return

            Dim mask As CoordinateMask = DirectCast(item.Tag, CoordinateMask)
            ' The undo record is taken before the data changes, so undo brings back the previous
            ' mask.
            RecordPersistentDataEvent(String.Format("坐标掩码({0})", mask))
            ' Clearing first leaves exactly one persistent value, which is the case the menu check
            ' in AppendAdditionalMenuItems reads.
            PersistentData.Clear()
            SetPersistentData(mask)

            ' Expiring with True triggers a new solution so downstream components pick up the new
            ' mask.
            ExpireSolution(True)

        End Sub

        ''' <summary>
        ''' Both prompts cancel, so the mask can come only from the menu, from code or from wires.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByRef values As List(Of CoordinateMaskType)) As GH_GetterResult
            Return GH_GetterResult.cancel
        End Function
        Protected Overrides Function Prompt_Singular(ByRef value As CoordinateMaskType) As GH_GetterResult
            Return GH_GetterResult.cancel
        End Function

    End Class
End Namespace
