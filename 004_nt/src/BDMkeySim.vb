''' <summary>
''' Edits the KeySim properties of one paired Bluetooth device (braille key simulation profile,
''' HID keyboard layout, delays, maximum sizes) and writes BDM_KeySim.xml for all of them.
''' </summary>
Friend Class BDMkeySim

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Holds the whole list because the OK handler writes every device to the file, not just the
    ''' edited one.
    ''' </summary>
    Private devices As List(Of BrailleDisplayMode.BTDeviceProps)
    ''' <summary>
    ''' The entry picked from devices by index in Show; the OK handler assigns the new values to it.
    ''' </summary>
    Private dev As BrailleDisplayMode.BTDeviceProps

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls(BrailleDisplayMode.XmlFile, Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' Adds current when it is not among the offered names, so a stored profile or layout that is
    ''' no longer offered still appears and stays selected. For example, names A and B with current
    ''' "C" give the list A, B, C with C selected.
    ''' </summary>
    Private Shared Sub FillList(ByVal lb As ListBox, ByVal names As List(Of String), ByVal current As String)
        lb.Items.Clear()
        For Each n As String In names
            lb.Items.Add(n)
        Next
        If Not lb.Items.Contains(current) Then lb.Items.Add(current)
        lb.SelectedItem = current
    End Sub

    ''' <param name="devices">the list of frmBrailleDisplayMode (List(Of BTDeviceProps))</param>
    ''' <param name="index">the device to edit</param>
    Friend Overloads Sub Show(ByVal devices As Object, ByVal index As Integer)
        ' The argument must be a List(Of BTDeviceProps), or CType fails; index must lie within
        ' that list.
        Me.devices = CType(devices, List(Of BrailleDisplayMode.BTDeviceProps))
        dev = Me.devices(index)
        L_Device.Text = dev.BTdev.Name
        FillList(LB_BrlSimProfile, BrailleDisplayMode.keySim.BrlConverter.getNames(), dev.BrlSimProfile)
        FillList(LB_HidSimKbdLayout, BrailleDisplayMode.keySim.HidConverter.getNames(), dev.HidSimKbdLayout)
        TB_BrlSimDelay.Text = dev.BrlSimDelay.ToString
        TB_BrlSimMaxsize.Text = dev.BrlSimMaxsize.ToString
        TB_HidSimDelay.Text = dev.HidSimDelay.ToString
        TB_HidSimMaxsize.Text = dev.HidSimMaxsize.ToString
        MyBase.Show()
        FormReader.SetInitialFocus(LB_BrlSimProfile)
    End Sub

    ''' <summary>Reads a value from min to max; shows the range error and returns False otherwise.</summary>
    Private Function ReadValue(ByVal tb As Control, ByVal min As Integer, ByVal max As Integer, ByRef value As Integer) As Boolean
        ' Returns True only for min <= value <= max. Otherwise it focuses the box and shows the
        ' message with the limits filled in. For example, "0" with 1..1000 shows "1" and "1000"
        ' and returns False.
        value = Strings.read_int(tb.Text)
        If value >= min And value <= max Then Return True
        tb.Focus()
        StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", min.ToString).Replace("_MAX_", max.ToString), StandardDialogs.MsgBox.enMessageType.error)
        Return False
    End Function

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim brlDelay, brlMax, hidDelay, hidMax As Integer
        ' AndAlso stops at the first invalid field, so only one message appears and focus stays on
        ' that box. No field of dev changes unless all four values pass: delays must be 1–1000 and
        ' maximum sizes 1–100000.
        If Not (ReadValue(TB_BrlSimDelay, 1, 1000, brlDelay) AndAlso ReadValue(TB_BrlSimMaxsize, 1, 100000, brlMax) _
                AndAlso ReadValue(TB_HidSimDelay, 1, 1000, hidDelay) AndAlso ReadValue(TB_HidSimMaxsize, 1, 100000, hidMax)) Then Exit Sub
        ' FillList always selected an item in Show, so SelectedItem is set here unless the user
        ' cleared it.
        dev.BrlSimProfile = LB_BrlSimProfile.SelectedItem.ToString
        dev.HidSimKbdLayout = LB_HidSimKbdLayout.SelectedItem.ToString
        dev.BrlSimDelay = brlDelay
        dev.BrlSimMaxsize = brlMax
        dev.HidSimDelay = hidDelay
        dev.HidSimMaxsize = hidMax
        BrailleDisplayMode.BTDeviceProps.WriteToFile(devices)
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
