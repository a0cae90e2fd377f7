''' <summary>
''' Braille display settings dialog. Each Show loads the shared BrailleDisplayMode.settings into the
''' controls and binds the list of paired Bluetooth devices. OK copies the controls back into
''' settings, writes them to the XML file and then applies the emulation mode. Cancel only hides the
''' form, so its edits are replaced on the next Show. The HID test text is the exception, because it
''' is written to settings as soon as it is typed.
''' </summary>
Public Class frmBrailleDisplayMode
    Inherits System.Windows.Forms.Form

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MyNew()
    End Sub

    Private WithEvents FormReader As nt.FormReader

    ''' <summary>
    ''' The position of each entry is what gets stored as DeviceEmulationMode, so reordering these
    ''' three lines changes what saved values mean.
    ''' </summary>
    Private Sub MyNew()
        Me.LB_DeviceEmulation.Items.Add("VarioUltra")
        Me.LB_DeviceEmulation.Items.Add("VarioConnect")
        Me.LB_DeviceEmulation.Items.Add("Pronto")

        Me.FormReader = New nt.FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls(nt.BrailleDisplayMode.XmlFile, Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With
    End Sub


    Friend Shadows Sub Show()
        MyBase.Show()
        ' A stored mode outside 0 to 2 makes the SelectedIndex setter throw, and the catch ignores
        ' it. The list then keeps its previous selection.
        Try
            Me.LB_DeviceEmulation.SelectedIndex = BrailleDisplayMode.settings.DeviceEmulationMode
        Catch ex As Exception
        End Try
        Me.CB_MsgOnDeviceConnected.Checked = BrailleDisplayMode.settings.MsgOnDeviceConnected
        Me.CB_VibrateOnDeviceConnected.Checked = BrailleDisplayMode.settings.VibrateOnDeviceConnected
        Me.CB_SwitchonBtautomatically.Checked = BrailleDisplayMode.settings.SwitchonBtAutomatically

        Dim devices_pair_list As List(Of BrailleDisplayMode.BTDeviceProps) = BrailleDisplayMode.BTDeviceProps.getAllPairedBTDevices()

        With Me.LB_PairedDevices
            .BeginUpdate()
            .DataSource = devices_pair_list
            .EndUpdate()
        End With
        ' The key simulation form needs a paired device to work on, so the button stays disabled
        ' when the list is empty.
        Me.BT_KeySimProps.Enabled = (devices_pair_list.Count > 0)

        Me.TB_HIDsimulate.Enabled = nt.Config.EditLocalize

        Me.FormReader.SetInitialFocus(Me.LB_DeviceEmulation)
    End Sub

    ''' <summary>
    ''' The form is created on the first click and reused after that.
    ''' </summary>
    Dim frmBDMkeySim As BDMkeySim
    Private Sub BT_KeySimProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_KeySimProps.Click
        If (Me.LB_PairedDevices.SelectedIndex >= 0) Then
            If (frmBDMkeySim Is Nothing) Then frmBDMkeySim = New BDMkeySim
            ' The whole bound device list is passed along with the selected index, not just the
            ' selected item.
            frmBDMkeySim.Show(Me.LB_PairedDevices.DataSource, Me.LB_PairedDevices.SelectedIndex)
        End If
    End Sub

    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
        With BrailleDisplayMode.settings
            .DeviceEmulationMode = Me.LB_DeviceEmulation.SelectedIndex
            .MsgOnDeviceConnected = Me.CB_MsgOnDeviceConnected.Checked
            .VibrateOnDeviceConnected = Me.CB_VibrateOnDeviceConnected.Checked
            .SwitchonBtAutomatically = Me.CB_SwitchonBtautomatically.Checked
        End With

        ' The settings are saved before SetDeviceEmulationMode runs.
        nt.FormReader.WriteUserData(nt.BrailleDisplayMode.settings, nt.BrailleDisplayMode.XmlFile, "")

        nt.BrailleDisplayMode.SetDeviceEmulationMode()

        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub TB_simulate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TB_HIDsimulate.TextChanged
        ' This writes straight into settings, so Cancel does not undo it.
        BrailleDisplayMode.settings.HidTestKeystrokes = Me.TB_HIDsimulate.Text
    End Sub

End Class
