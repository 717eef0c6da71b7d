' Replaces null items in a list, and optionally invalid ones, with items taken in order from a
' replacement list. It also outputs how many items were replaced. The replace-invalids option is a
' toggle in the context menu with undo support. It shows on the component's message and is saved
' to and restored from the file.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Namespace ArrayComponents
Public Class Component_ReplaceNull
  Inherits GH_Component

  ''' <summary>
  ''' Toggled only through the context menu and restored by Read. When True, invalid items are
  ''' replaced as well as nulls.
  ''' </summary>
  Private m_replaceInvalids As Boolean = False

  Sub New()
    MyBase.New("替换空值", "NullRep", "用其他数据替换空值或无效数据", "集合", "列表")
    Hidden = True
  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("项", "I", "要测试空值的项", GH_ParamAccess.list)
    pManager.AddGenericParameter("代替物", "R", "用于替换空值的项", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.AddGenericParameter("项", "I", "无任何空值的列", GH_ParamAccess.list)
    pManager.AddIntegerParameter("总数", "N", "已被替换的项数", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    Dim itms As New List(Of IGH_Goo)
    Dim repl As New List(Of IGH_Goo)

    DA.GetDataList(0, itms)
    DA.GetDataList(1, repl)

    ' Each replaced item takes the next replacement, and the last replacement is reused once the
    ' list runs out. For example, with two replacements and four nulls, ri becomes 0, 1, 1, 1. rc
    ' counts every replaced item.
    Dim ri As Integer = -1
    Dim rc As Integer = 0

    For i As Integer = 0 To itms.Count - 1
      If itms(i) Is Nothing Then
        ri += 1
        If ri >= repl.Count Then ri = repl.Count - 1
        itms(i) = repl(ri)
        rc += 1
      ElseIf m_replaceInvalids AndAlso Not itms(i).IsValid Then
        ri += 1
        If ri >= repl.Count Then ri = repl.Count - 1
        itms(i) = repl(ri)
        rc += 1
      End If
    Next

    DA.SetDataList(0, itms)
    DA.SetData(1, rc)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.ReplaceNulls_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{F3230ECB-3631-4d6f-86F2-EF4B2ED37F45}")
    End Get
  End Property

  Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
    GH_DocumentObject.Menu_AppendItem( _
        menu, _
        "替换无效数据(&R)", _
        AddressOf MenuReplaceInvalidsClicked, _
        True, _
        m_replaceInvalids) _
     .ToolTipText _
        = "若勾选，则无效数据也被替换"
  End Sub
  ''' <summary>
  ''' The undo record is taken before the flag changes, so undo restores the previous state. The
  ''' component then refreshes its message and re-solves.
  ''' </summary>
  Private Sub MenuReplaceInvalidsClicked(ByVal sender As Object, ByVal e As EventArgs)
    RecordUndoEvent("替换无效")
    m_replaceInvalids = Not m_replaceInvalids
    UpdateMessage()
    ExpireSolution(True)
  End Sub
  Private Sub UpdateMessage()
    If m_replaceInvalids Then
      Message = "Invalids"
    Else
      Message = Nothing
    End If
  End Sub

  ''' <summary>
  ''' The flag is written only when True. Read defaults it to False, so a missing key round-trips
  ''' correctly.
  ''' </summary>
  Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
    If m_replaceInvalids Then
      writer.SetBoolean("ReplaceInvalids", m_replaceInvalids)
    End If
    Return MyBase.Write(writer)
  End Function
  Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
    ' Resetting first ensures that a file without the key loads with invalids kept. The message is
    ' refreshed so the restored state is visible.
    m_replaceInvalids = False
    reader.TryGetBoolean("ReplaceInvalids", m_replaceInvalids)
    UpdateMessage()
    Return MyBase.Read(reader)
  End Function
End Class
End Namespace
