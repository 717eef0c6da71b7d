' Splits a colour into alpha, red, green and blue outputs, either as fractions of 255 or as raw
' byte values. The m_integers flag chooses the mode. A context-menu item toggles the flag, records
' an undo step, refreshes the canvas message and re-solves. Write and Read persist the flag so a
' file reopens in the same mode. UpdateMessage has to follow every change to the flag, including
' construction and reading, so the label matches the outputs.
Imports Grasshopper.Kernel

Namespace ColourComponents
Public Class Component_ColourSplitARGB
    Inherits GH_Component

    ''' <summary>
    ''' When True, the channels are output as integers 0 to 255. When False, each channel is divided
    ''' by 255.
    ''' </summary>
    Private m_integers As Boolean = False

    Public Sub New()
        MyBase.New("分割ARGB", "ARGB", _
                   "将色彩分割成浮点{ARGB}通道。", _
                   "显示", "色彩")

        ' The flag starts False, so this shows "[0-1]" on a new component.
        Me.UpdateMessage()
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddColourParameter("色彩", "C", "输入的色彩", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("α", "A", "α通道", GH_ParamAccess.item)
        pManager.AddNumberParameter("红", "R", "红色通道", GH_ParamAccess.item)
        pManager.AddNumberParameter("绿", "G", "绿色通道", GH_ParamAccess.item)
        pManager.AddNumberParameter("蓝", "B", "蓝色通道", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim cVal As Grasshopper.Kernel.Types.GH_Colour = Nothing
        If (DA.GetData(0, cVal)) Then
            ' An invalid colour leaves all four outputs unset.
            If (cVal.IsValid) Then

                If (m_integers) Then
                    DA.SetData(0, cVal.Value.A)
                    DA.SetData(1, cVal.Value.R)
                    DA.SetData(2, cVal.Value.G)
                    DA.SetData(3, cVal.Value.B)
                Else
                    ' Dividing by 255.0 maps bytes onto 0 to 1: a channel of 128 gives about
                    ' 0.502, and 255 gives exactly 1.0.
                    DA.SetData(0, cVal.Value.A / 255.0#)
                    DA.SetData(1, cVal.Value.R / 255.0#)
                    DA.SetData(2, cVal.Value.G / 255.0#)
                    DA.SetData(3, cVal.Value.B / 255.0#)
                End If

            End If
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{350F7D03-A48F-4121-BCEE-328CFE1ED9EF}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.SplitARGB_24x24
        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)

        Dim itm As Windows.Forms.ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, _
                                                                        "整数通道(&I)", _
                                                                        AddressOf MenuIntegerChannelClicked, _
                                                                        True, _
                                                                        m_integers)
        itm.ToolTipText = "勾选后，通道值将是整数[0〜255]，而不是浮点数[0.0〜1.0]"

    End Sub

    Private Sub MenuIntegerChannelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The undo event is recorded before the flag flips, so undoing restores the previous mode.
        Me.RecordUndoEvent("整数通道")
        m_integers = Not m_integers
        Me.UpdateMessage()
        ' Expiring with True recomputes at once, so the outputs switch format immediately.
        Me.ExpireSolution(True)
    End Sub

    Private Sub UpdateMessage()
        If (m_integers) Then
            Me.Message = "[0-255]"
        Else
            Me.Message = "[0-1]"
        End If
    End Sub


    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
        ' The key is written only when the flag is True. Its absence means floating mode, which is
        ' why Read resets the flag before looking for it.
        If (m_integers) Then
            writer.SetBoolean("IntegerChannels", True)
        End If

        Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
        ' The reset makes a file without the key load as floating mode instead of keeping whatever
        ' mode this instance already had.
        m_integers = False
        reader.TryGetBoolean("IntegerChannels", m_integers)

        Me.UpdateMessage()
        Return MyBase.Read(reader)
    End Function
End Class
End Namespace
