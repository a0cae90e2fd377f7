Imports System.IO
Imports System.Text
Imports System.Xml
Imports VarioLib
Imports nt.StandardDialogs
Imports nt.Tools
''' <summary>
''' All members are Shared, so the whole program shares one braille-display state. Event handlers
''' from VarioLib and from the device buttons read and change that state, with no locking.
''' </summary>
Public Class BrailleDisplayMode

    ''' <summary>
    ''' Filled from XmlFile by init through FormReader.ReadUserData. The emulation mode, connection
    ''' messages, vibration and automatic Bluetooth switching all read these values.
    ''' </summary>
    Friend Shared settings As New BrailleDisplayMode_Settings
    Friend Shared XmlFile As String = "BrailleDisplay.xml"
    ''' <summary>
    ''' Shared field initializers run in textual order, so XmlFile already holds its file name when
    ''' this constructor localizes the strings from it. Moving this line above XmlFile would pass
    ''' Nothing.
    ''' </summary>
    Shared str As New BrailleDisplayMode_Strings(XmlFile)

    ''' <summary>
    ''' The channel that the next Start uses, and the channel whose paired device keySim looks up.
    ''' It is updated by the Started and CurrentChannelChanged events and compared there to skip
    ''' repeated announcements.
    ''' </summary>
    Private Shared currentChannel As VarioLib.BrailleDisplayMode.Channels
    ''' <summary>
    ''' When True, the next Started event shows no channel announcement and clears the flag.
    ''' ShowMessage sets it on every call, ShowNextStartMsg sets or clears it directly, and a mode
    ''' switch clears it before starting.
    ''' </summary>
    Private Shared flag_IsMsgBox As Boolean = False

    ' --------------------------------------------------------------------------------------------
    ' initialization

    Friend Shared Sub init()

        ' Settings must be loaded before SetDeviceEmulationMode, which reads
        ' settings.DeviceEmulationMode.
        FormReader.ReadUserData(settings, XmlFile, "")

        SetDeviceEmulationMode()

        ' The physical mode switch drives Start and Stop. UpdateMode covers the case where the
        ' switch changed while no event was delivered, for example before loading finished.
        AddHandler VarioUltraInputEx.OnModeSwitch, AddressOf VarioUltraInputEx_OnModeSwitch
        AddHandler AppManager.On_LoadFinished, AddressOf UpdateMode

        ' Default channel for the first Start triggered by the mode switch. Later Started and
        ' CurrentChannelChanged events replace it.
        currentChannel = VarioLib.BrailleDisplayMode.Channels.USB

        ' The library reports state changes back through these events. The handlers below keep
        ' currentChannel and ConnectedDevices in step with them and decide which hints to show.
        AddHandler VarioLib.BrailleDisplayMode.Started, AddressOf BrlDispMode_Started
        AddHandler VarioLib.BrailleDisplayMode.Stopped, AddressOf BrlDispMode_Stopped
        AddHandler VarioLib.BrailleDisplayMode.ConnectionChanged, AddressOf BrlDispMode_ConnectionChanged
        AddHandler VarioLib.BrailleDisplayMode.CurrentChannelChanged, AddressOf BrlDispMode_CurrentChannelChanged
        AddHandler VarioLib.BrailleDisplayMode.CustomShortcut, AddressOf BrlDispMode_CustomShortcut

        ' Tracks the Bluetooth power-up in isBtTurningOn, so that ShowChannel_and_SwitchonBT does
        ' not call Bluetooth.On twice.
        AddHandler Bluetooth.OnStateChanged, AddressOf Bluetooth_OnStateChanged

        ' delegate to KeySim:
        AddHandler HidSimulation.Instance.SimulationStatus, AddressOf keySim.HidSimulationStatus
        ' ----------------------------------------
    End Sub

    ''' <summary>
    ''' showIt = True clears flag_IsMsgBox, so the next Started event announces its channel. False
    ''' sets the flag, so that announcement is skipped once.
    ''' </summary>
    Friend Shared Sub ShowNextStartMsg(ByVal showIt As Boolean)
        If showIt Then flag_IsMsgBox = False Else flag_IsMsgBox = True
    End Sub

    ''' <summary>
    ''' Runs when the application finishes loading. If the physical switch and the running state
    ''' disagree, it replays the switch event with a zero timestamp, which starts or stops the mode
    ''' to match the switch.
    ''' </summary>
    Friend Shared Sub UpdateMode()
        If DeviceButtons.ModeSwitch <> VarioLib.BrailleDisplayMode.Running Then
            ' mode switch and BrailleDisplayMode state differ
            VarioUltraInputEx_OnModeSwitch(DeviceButtons.ModeSwitch, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same reconciliation as UpdateMode. In addition, when the mode is already running and matches
    ''' the switch, it repeats the channel hint so the user learns which channel is active after
    ''' resuming.
    ''' </summary>
    Friend Shared Sub UpdateModeAfterSuspend()
        If DeviceButtons.ModeSwitch <> VarioLib.BrailleDisplayMode.Running Then
            ' mode switch and BrailleDisplayMode state differ
            VarioUltraInputEx_OnModeSwitch(DeviceButtons.ModeSwitch, Nothing)

        ElseIf VarioLib.BrailleDisplayMode.Running Then
            ' BrailleDisplayMode is running during ReadWriting

            Dim msg As String = str.GetChannel(currentChannel)

            ' USB needs no Bluetooth, so a plain hint without a minimum show time is enough. The
            ' final True lets the hint offer channel assignment.
            If currentChannel = VarioLib.BrailleDisplayMode.Channels.USB Then
                ShowMessage(msg, MsgBox.enHintType.hint, 0, True)

            Else
                ' For any other channel the hint says Bluetooth is starting and stays for at least
                ' 10000 ms. This branch only shows the hint and does not call Bluetooth.On.
                msg &= " " & str.startingBluetooth
                ShowMessage(msg, MsgBox.enHintType.hint, 10000)
            End If
        End If
    End Sub


#Region "Event Handlers"

    ' --------------------------------------------------------------------------------------------
    ' handle VarioLib SimpleNotification events

    Private Shared Sub VarioUltraInputEx_OnModeSwitch(ByVal Key As Boolean, ByVal TimeStamp As Long)
        ' Simulations are stopped on switch-off before the power check, so a running keystroke
        ' simulation ends even when the device is not fully on.
        If Key = False Then keySim.stop()
        If Power.Status <> Power.enStatus.IsOn Then Exit Sub

        Power.ResetCounter()
        ' Clearing the flag here makes sure a manual switch-on always announces the channel in
        ' BrlDispMode_Started, even if an earlier message had set the flag.
        flag_IsMsgBox = False

        ' Key is the switch position: True starts on the last known channel with 0 as second
        ' argument, False stops the mode.
        If Key Then
            VarioLib.BrailleDisplayMode.Start(currentChannel, 0)

        Else
            VarioLib.BrailleDisplayMode.Stop()
        End If
    End Sub

    ''' <summary>
    ''' True between BT_TURNING_ON and BT_STATE_UP. While it is set, ShowChannel_and_SwitchonBT does not
    ''' call Bluetooth.On again, but it still shows the "starting" hint.
    ''' </summary>
    Private Shared isBtTurningOn As Boolean = False

    ''' <summary>
    ''' Only three states matter. TURNING_ON and STATE_UP set and clear isBtTurningOn. OFF produces
    ''' a hint only while the mode switch is on, so turning Bluetooth off in normal use stays
    ''' silent.
    ''' </summary>
    Private Shared Sub Bluetooth_OnStateChanged()
        Select Case Bluetooth.State
            Case VarioLib.Bluetooth.BT_STATE.BT_TURNING_ON
                isBtTurningOn = True
            Case VarioLib.Bluetooth.BT_STATE.BT_STATE_UP
                isBtTurningOn = False
            Case VarioLib.Bluetooth.BT_STATE.BT_STATE_OFF
                If DeviceButtons.ModeSwitch = True Then
                    ShowMessage(str.BluetoothOff)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Raised by the library when the active channel changes, for example after a channel key.
    ''' </summary>
    Private Shared Sub BrlDispMode_CurrentChannelChanged(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal deviceName As String)

        ' A repeated event for the channel already stored is ignored, so the same announcement
        ' does not appear twice.
        If currentChannel = channel Then Exit Sub

        ' Both simulations use the paired device of currentChannel. They are stopped before the
        ' channel changes so keystrokes don't continue to the device of the previous channel.
        keySim.stop()
        currentChannel = channel
        ShowChannel_and_SwitchonBT(channel, deviceName)
    End Sub

    ''' <summary>
    ''' Keeps ConnectedDevices up to date for ShowDeviceList, then optionally announces the change
    ''' by text and vibration.
    ''' </summary>
    Private Shared Sub BrlDispMode_ConnectionChanged(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal connected As Boolean, ByVal deviceName As String)

        ' Collecting currently connected devices:

        If connected Then
            ' An empty name is stored as the localized "unknown device" text, so a connected
            ' channel never shows up as empty in the device list.
            If String.IsNullOrEmpty(deviceName) Then deviceName = str.unknownDevice
            ConnectedDevices(ChannelToIndex(channel)) = deviceName
        Else
            ConnectedDevices(ChannelToIndex(channel)) = ""
        End If

        ' suppress "connected/disconnected" after switching channel (e.g. BT1 <-> USB the device is "disconnected" and "connected" immediately):

        If suppressCC(channel, connected) Then Return

        ' Text and vibration are only produced while the mode switch is on. With the switch off,
        ' connection changes are recorded silently.
        If DeviceButtons.ModeSwitch Then

            If settings.MsgOnDeviceConnected Then
                Dim msg As String = ""
                If connected Then msg = str.DeviceConnected
                If Not connected Then msg = str.DeviceDisconnected

                ' With the default templates, BT1 and a device named Reader, "_CHANNEL_ _DEVICE_
                ' connected" becomes "bt1 Reader connected". Localized templates can reorder the
                ' placeholders.
                msg = msg.Replace("_DEVICE_", deviceName)
                msg = msg.Replace("_CHANNEL_", str.GetChannel(channel))

                ShowMessage(msg)
            End If

            If settings.VibrateOnDeviceConnected Then
                Dim pat As String = str.GetMotor(channel, connected)
                ' GetMotor returns an empty pattern for USB and for unknown channels, so those
                ' channels never vibrate.
                If pat.Length > 0 Then Tools.Motor.Run(pat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles key chords that the library passes through in braille display mode. Each chord also
    ''' resets the power counter, like other user input here.
    ''' </summary>
    Private Shared Sub BrlDispMode_CustomShortcut(ByVal Keys As VarioLib.BrailleDisplayMode.BrailleKeys)

        Power.ResetCounter()

        Select Case Keys
            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_02_07_08
                ' Errors from switching Bluetooth off are ignored, so a failed attempt from a key
                ' chord leaves the display mode undisturbed.
                Try
                    Bluetooth.Off()
                Catch ex As Exception
                End Try

            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_01_06_07_08
                ShowInfoMessage()

            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_03
                ShowDeviceList()

            ' Two different chords stop the simulations: one next to the braille start chord and
            ' one next to the HID start chord.
            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_08_07_08
                keySim.start_Brl()

            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_01_02_08
                keySim.stop()

            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_08_06_08
                keySim.start_HID()


            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_01_03_08
                keySim.stop()

            Case VarioLib.BrailleDisplayMode.BrailleKeys.DOTS_02_03_08
                ' The HID test run uses settings.HidTestKeystrokes and is only reachable when
                ' Config.EditLocalize is set.
                If Config.EditLocalize Then keySim.start_HID_Test()
        End Select

    End Sub

    ''' <summary>
    ''' Records the channel the library actually started on, which can differ from the one requested
    ''' in Start.
    ''' </summary>
    Private Shared Sub BrlDispMode_Started(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal deviceName As String)
        currentChannel = channel

        ' save name of currently used usb device
        If channel = VarioLib.BrailleDisplayMode.Channels.USB AndAlso (VarioLib.BrailleDisplayMode.ConnectedChannels And VarioLib.BrailleDisplayMode.Channels.USB) = 1 Then
            ' When the start is on USB and the USB bit test of ConnectedChannels gives 1, slot 0
            ' of ConnectedDevices gets the device name. An empty name is replaced by the
            ' unknown-device text.
            Dim newname As String = deviceName
            If String.IsNullOrEmpty(newname) Then newname = str.unknownDevice
            ConnectedDevices(0) = newname
        End If

        ' A message shown earlier, or a call to ShowNextStartMsg(False), leaves the flag set. This
        ' start is then not announced and the flag is cleared, so the following start is announced
        ' again.
        If flag_IsMsgBox Then
            flag_IsMsgBox = False
            Exit Sub
        End If

        ShowChannel_and_SwitchonBT(channel, deviceName)
    End Sub

    Private Shared Sub BrlDispMode_Stopped()
    End Sub

    ' --------------------------------------------------------------------------------------------
    ' functions

    Private Shared suppressCC_src As VarioLib.BrailleDisplayMode.Channels = 0
    ''' <summary>
    ''' A channel swap window set by suppressConnectionChangedMsg. suppressCC_until is an
    ''' Environment.TickCount deadline and suppressCC_cnt is the number of events still to swallow.
    ''' </summary>
    Private Shared suppressCC_dst As VarioLib.BrailleDisplayMode.Channels = 0
    Private Shared suppressCC_until As Int32 = 0
    Private Shared suppressCC_cnt As Integer = 0

    ''' <summary>
    ''' Called before switching from channel src to channel dest, so the disconnect and reconnect
    ''' events caused by the switch produce no hints.
    ''' </summary>
    Public Shared Sub suppressConnectionChangedMsg(ByVal src As VarioLib.BrailleDisplayMode.Channels, ByVal dest As VarioLib.BrailleDisplayMode.Channels)
        suppressCC_src = src
        suppressCC_dst = dest
        ' The window lasts 2000 ms and swallows at most 3 events, whichever ends first.
        suppressCC_until = Environment.TickCount + 2000
        suppressCC_cnt = 3
    End Sub

    ''' <summary>
    ''' Returns True when the connection event should be silenced. Events that match the swap are
    ''' counted down, and other events pass unchanged.
    ''' </summary>
    Private Shared Function suppressCC(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal connected As Boolean) As Boolean

        ' After the deadline, or once the count is used up, both values are reset to 0. Later
        ' calls then fall through here until a new window is set.
        If (Environment.TickCount > suppressCC_until) Or (suppressCC_cnt <= 0) Then
            suppressCC_until = 0 : suppressCC_cnt = 0
            Return False
        End If

        ' Any event on the source channel matches, whether it connects or disconnects. On the
        ' destination channel only a disconnect matches. Example: src = BT1 and dest = USB, a USB
        ' connect inside the window is still announced.
        Dim unplug As Integer = If(channel = suppressCC_src, 1, 0)
        Dim plugin As Integer = If(channel = suppressCC_dst AndAlso connected = False, 1, 0)
        If (unplug Or plugin) <> 0 Then
            suppressCC_cnt -= 1
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps a channel to its slot in ConnectedDevices: USB 0, BT1 to BT4 1 to 4.
    ''' </summary>
    Private Shared Function ChannelToIndex(ByVal channel As VarioLib.BrailleDisplayMode.Channels) As Integer
        Select Case channel
            Case VarioLib.BrailleDisplayMode.Channels.USB : Return 0
            Case VarioLib.BrailleDisplayMode.Channels.BT1 : Return 1
            Case VarioLib.BrailleDisplayMode.Channels.BT2 : Return 2
            Case VarioLib.BrailleDisplayMode.Channels.BT3 : Return 3
            Case VarioLib.BrailleDisplayMode.Channels.BT4 : Return 4
            ' Any other channel value falls back to slot 0, so it overwrites the USB entry.
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Central output for hints. Setting flag_IsMsgBox here means any message shown before the next
    ''' Started event hides that start's channel announcement.
    ''' </summary>
    Friend Shared Sub ShowMessage(ByVal msg As String, Optional ByVal msgType As MsgBox.enHintType = MsgBox.enHintType.hint, Optional ByVal MinShowTime As Integer = 0, Optional ByVal allowChannelAssignment As Boolean = False)
        flag_IsMsgBox = True
        FormReader.UnobtrusiveMessage.Show(msg, msgType, MinShowTime, Nothing, allowChannelAssignment)
    End Sub

    ''' <summary>
    ''' Builds the status line from the localized InfoMessage template by replacing its time, date,
    ''' battery and charge-state placeholders.
    ''' </summary>
    Friend Shared Sub ShowInfoMessage()
        Dim template As String = str.InfoMessage

        Dim localTime As Date = Clock.LocalTime
        Dim time As String = DateTime.Time2HMStr(localTime)
        Dim date_ As String = DateTime.Date2Str(localTime)

        Dim charge As String = Power.Charge().ToString
        ' An uncalibrated battery puts the localized "approximately" text in front of the charge
        ' figure.
        If Battery.CurrentState.CalibrationStatus <> Battery.CalibtrationStates.Calibrated Then
            charge = Strings.General.Approximately & charge

        End If

        Dim ChargeState As String = ""
        ' The charge state stays empty without AC power. With AC power it shows quick charge while
        ' charging, otherwise preserve charge.
        If ProntoLib2.PowerManagement.ACPower Then
            If ProntoLib2.PowerManagement.Charging Then
                ChargeState = Power.Power_Strings.accu_quickcharge
            Else
                ChargeState = Power.Power_Strings.accu_preservecharge
            End If
        End If

        ' With the default template, charge 80 and no AC power, "_BATT_% _CHARGESTATE_ _TIME_
        ' _DATE_" starts with "80% " followed by an empty charge-state field and then the time and
        ' date.
        template = template.Replace("_TIME_", time).Replace("_DATE_", date_)
        template = template.Replace("_BATT_", charge).Replace("_CHARGESTATE_", ChargeState)
        ShowMessage(template)
    End Sub

    ' stores the names of all currently connected devices. 
    ' ConnectedDevices(0) is USB, 1..4 is BT1..BT4
    Private Shared ConnectedDevices(0 To 4) As String

    ''' <summary>
    ''' Shows one line for USB and BT1 to BT4, filled from ConnectedDevices.
    ''' </summary>
    Friend Shared Sub ShowDeviceList()
        ' list of BT devices that are mapped to a channel: see if the device is connected, if it is not then display 
        ' "(<mapped device>)"

        Dim usb As String = ConnectedDevices(0)
        ' An unconnected USB slot is shown empty, since no device is mapped to USB.
        If String.IsNullOrEmpty(usb) Then usb = ""

        Dim bt1 As String = ConnectedDevices(1)
        ' An unconnected BT1 to BT3 shows its mapped device in MappedDevice form. With no mapping
        ' the default template becomes "()".
        If String.IsNullOrEmpty(bt1) Then bt1 = str.MappedDevice.Replace("_DEVICE_", getMappedDeviceName(VarioLib.BrailleDisplayMode.Channels.BT1))

        Dim bt2 As String = ConnectedDevices(2)
        If String.IsNullOrEmpty(bt2) Then bt2 = str.MappedDevice.Replace("_DEVICE_", getMappedDeviceName(VarioLib.BrailleDisplayMode.Channels.BT2))

        Dim bt3 As String = ConnectedDevices(3)
        If String.IsNullOrEmpty(bt3) Then bt3 = str.MappedDevice.Replace("_DEVICE_", getMappedDeviceName(VarioLib.BrailleDisplayMode.Channels.BT3))

        Dim bt4 As String = ConnectedDevices(4)
        ' BT4 stays empty when unconnected. getMappedDeviceName returns an empty string for BT4
        ' anyway.
        If String.IsNullOrEmpty(bt4) Then bt4 = ""

        Dim msg As String = str.DeviceList
        ' Each placeholder is replaced once per Replace call, and every occurrence of it is
        ' replaced.
        msg = msg.Replace("_USB_", usb).Replace("_BT1_", bt1).Replace("_BT2_", bt2).Replace("_BT3_", bt3).Replace("_BT4_", bt4)
        ShowMessage(msg)
    End Sub

    ''' <summary>
    ''' Announces channel and device, and switches Bluetooth on when needed. The hint is shown
    ''' before Bluetooth.On is called.
    ''' </summary>
    Private Shared Sub ShowChannel_and_SwitchonBT(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal deviceName As String)
        Dim switchon_BT As Boolean = False

        ' set and correct devicename (value maybe empty)
        Dim name As String
        ' The library may report an empty device name, so the unknown-device text is used for
        ' display.
        If (String.IsNullOrEmpty(deviceName)) Then name = str.unknownDevice Else name = deviceName

        ' Only BT1 to BT4 count as Bluetooth channels. USB and any other value give False.
        Dim isBT As Boolean = channel = VarioLib.BrailleDisplayMode.Channels.BT1 Or channel = VarioLib.BrailleDisplayMode.Channels.BT2 Or channel = VarioLib.BrailleDisplayMode.Channels.BT3 Or channel = VarioLib.BrailleDisplayMode.Channels.BT4

        ' With SwitchonBtAutomatically set, even a USB channel switches Bluetooth on. The
        ' "starting" text below still appears only for Bluetooth channels, so in that case
        ' Bluetooth starts without a hint.
        If isBT OrElse settings.SwitchonBtAutomatically Then
            ' Bluetooth.On is not called again while a power-up is already running (isBtTurningOn)
            ' or when Bluetooth is already up.
            If VarioLib.Bluetooth.State <> VarioLib.Bluetooth.BT_STATE.BT_STATE_UP AndAlso isBtTurningOn = False Then
                switchon_BT = True
            End If
        End If

        Dim msg As String = str.GetChannel(channel)
        ' Channels are tested as bit flags: the channel counts as connected only if all of its
        ' bits are set in ConnectedChannels.
        If (VarioLib.BrailleDisplayMode.ConnectedChannels And channel) = channel Then
            ' channel is already connected
            msg &= " " & name

            ' isBtTurningOn keeps the "starting" text while an earlier power-up is still running,
            ' even though this call does not start Bluetooth itself.
            If (switchon_BT Or isBtTurningOn) And isBT Then
                ' display on the braille display that BT is starting:
                msg &= " " & str.startingBluetooth
                ShowMessage(msg, MsgBox.enHintType.hint, 10000, True)
            Else
                ShowMessage(msg, MsgBox.enHintType.hint, 0, True)
            End If
        Else
            ' channel is not (yet) connected

            ' 1. give name of mapped device
            name = getMappedDeviceName(channel)

            ' 2. display 
            If name <> "" Then msg &= " " & str.MappedDevice.Replace("_DEVICE_", name)
            ' For an unconnected channel the name comes from the BT mapping files. USB, BT4, or a
            ' missing mapping give an empty name, and then the message names only the channel.
            If (switchon_BT Or isBtTurningOn) And isBT Then
                ' display that BT is starting:
                msg &= " " & str.startingBluetooth
                ShowMessage(msg, MsgBox.enHintType.hint, 10000)
            Else
                ShowMessage(msg)
            End If
        End If

        ' Bluetooth is switched on only after the hint is queued.
        If switchon_BT Then VarioLib.Bluetooth.On()
    End Sub

    ''' <summary>
    ''' Finds the name of the trusted Bluetooth device mapped to a channel in two steps. The
    ''' channel's address is read from BDM_MAP.XML, and that address is looked up in BT.XML. Any
    ''' missing file, entry or read error gives an empty string.
    ''' </summary>
    Private Shared Function getMappedDeviceName(ByVal channel As VarioLib.BrailleDisplayMode.Channels) As String

        ' does a BD exist that will be activated for Channel "channel"?
        ' In BDM_MAP.XML find the address and then look it up in BT.XML:

        Dim searchID As String = ""
        ' Only BT1 to BT3 have entries here. BT4 and USB keep searchID empty and return at once.
        If channel = VarioLib.BrailleDisplayMode.Channels.BT1 Then searchID = "BT1"
        If channel = VarioLib.BrailleDisplayMode.Channels.BT2 Then searchID = "BT2"
        If channel = VarioLib.BrailleDisplayMode.Channels.BT3 Then searchID = "BT3"
        If searchID = "" Then Return ""

        ' Both files are in the user path, and both must exist before either one is read.
        Dim ID_BDMAP As String = Strings.Pathes.User & "\BDM_MAP.XML"
        Dim ID_BT As String = Strings.Pathes.User & "\BT.XML"
        If File.Exists(ID_BDMAP) = False Then Return ""
        If File.Exists(ID_BT) = False Then Return ""

        Dim addr_str As String = ""
        Try
            ' The reader scans forward once. Inside a BDM_DEVICE_MAP element, an element named
            ' after the channel marks that the next text node is the address.
            Using fs As FileStream = File.Open(ID_BDMAP, FileMode.Open)
                Dim reader As XmlTextReader = New XmlTextReader(fs)
                ' With no resolver, external references in the file are not resolved while
                ' reading.
                reader.XmlResolver = Nothing
                Dim set_region_as_found As Boolean = False
                Dim set_channel_as_found As Boolean = False
                While reader.Read
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            If reader.Name = "BDM_DEVICE_MAP" Then
                                set_region_as_found = True
                            ElseIf set_region_as_found Then
                                If reader.Name = searchID Then set_channel_as_found = True
                            End If

                        ' The first text node after the channel element is taken as the address,
                        ' and the scan ends.
                        Case XmlNodeType.Text
                            If set_channel_as_found Then
                                addr_str = reader.Value
                                Exit While
                            End If

                        ' Leaving the channel element or the map region resets the flags, so text
                        ' outside them is not taken.
                        Case XmlNodeType.EndElement
                            If reader.Name = "BDM_DEVICE_MAP" Then
                                set_region_as_found = False
                            ElseIf reader.Name = searchID Then
                                set_channel_as_found = False
                            End If
                    End Select
                End While
                reader.Close()
            End Using
        Catch ex As Exception

        End Try

        ' Without an address there is nothing to look up, and BT.XML is not opened.
        If addr_str = "" Then Return ""

        Dim name As String = ""
        Try
            ' Second pass over BT.XML: inside TRUSTED_DEVICES, the first BTD element whose addr
            ' attribute exactly equals the address supplies its name attribute.
            Using fs As FileStream = File.Open(ID_BT, FileMode.Open)
                Dim reader As XmlTextReader = New XmlTextReader(fs)
                reader.XmlResolver = Nothing
                Dim set_region_as_found As Boolean = False
                While reader.Read
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            If reader.Name = "TRUSTED_DEVICES" Then
                                set_region_as_found = True
                            ElseIf set_region_as_found = True Then
                                If reader.Name = "BTD" Then
                                    ' A plain string comparison, so the address must be written
                                    ' the same way in both files, including case and separators.
                                    If reader.GetAttribute("addr") = addr_str Then
                                        name = reader.GetAttribute("name")
                                        Exit While
                                    End If
                                End If
                            End If

                        Case XmlNodeType.EndElement

                            If reader.Name = "TRUSTED_DEVICES" Then
                                set_region_as_found = False
                            End If
                    End Select
                End While
                reader.Close()
            End Using
        Catch ex As Exception
        End Try
        ' Empty if no matching BTD was found, or if reading failed partway.
        Return name
    End Function

#End Region

    ''' <summary>
    ''' Applies settings.DeviceEmulationMode to the library: 0, 1 and 2 choose the three shown
    ''' modes.
    ''' </summary>
    Friend Shared Sub SetDeviceEmulationMode()
        Dim mode As VarioLib.BrailleDisplayMode.DeviceEmulationMode
        Select Case settings.DeviceEmulationMode
            Case 0 : mode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.PowerBrailleXL
            Case 1 : mode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.BrailleDis_340
            Case 2 : mode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.BrailleDis_240_FM
            ' Any other stored value falls back to the same mode as 0.
            Case Else : mode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.PowerBrailleXL
        End Select

        ' The mode is set only when it differs, so the busy indicator appears only for a real
        ' change.
        If VarioLib.BrailleDisplayMode.EmulationMode <> mode Then
            ' set emulation-mode
            Braille.Busy.start(str.SettingEmulationMode)
            ' Errors while setting the mode are ignored. The library keeps whatever mode it has.
            Try
                VarioLib.BrailleDisplayMode.EmulationMode = mode
            Catch ex As Exception
            End Try
        End If
    End Sub

#Region "KeySim"
    ''' <summary>
    ''' A wrapper class around VarioLib.<see cref="VarioLib.KeySim"/> and VarioLib.<see cref="HidSimulation"/>.<br/>
    ''' It provides simulation parameter (device-specific) and reads key definitions from file.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class keySim

        ''' <summary>starts the simulation for the Braille display if it is not already running</summary>
        ''' <remarks>wraps <see cref="VarioLib.KeySim.SimulationBegin"/></remarks>
        Public Shared Sub start_Brl()
            ' Only one braille simulation runs at a time. A second start request is ignored while
            ' one runs.
            If VarioLib.KeySim.Instance.IsSimulationRunning Then Exit Sub
            ' The simulation parameters come from the trusted Bluetooth device whose name matches
            ' the device on currentChannel. Without such a device nothing starts.
            Dim BTsettings As BTDeviceProps = BTDeviceProps.getPairedBTDevice(currentChannel)
            If BTsettings Is Nothing Then Exit Sub

            Dim keystrokes() As UInt32 = Nothing
            ' Fills keystrokes with pairs of a cell or key code followed by 0. These are passed on
            ' with the device's per-key delay.
            getClipboardBrlData(keystrokes, BTsettings)
            VarioLib.KeySim.Instance.SimulationBegin(keystrokes, BTsettings.BrlSimDelay)
        End Sub

        ''' <summary>starts simulation of HID data if it is not already running</summary>
        ''' <remarks>wraps <see cref="HidSimulation.SimulationBegin"/></remarks>
        Public Shared Sub start_HID()
            ' As with start_Brl, a running HID simulation makes this a no-op, and so does the lack
            ' of a matching paired device.
            If HidSimulation.Instance.IsSimulationRunning Then Exit Sub
            Dim BTsettings As BTDeviceProps = BTDeviceProps.getPairedBTDevice(currentChannel)
            If BTsettings Is Nothing Then Exit Sub

            Dim keystrokes As List(Of Byte()) = Nothing
            getClipboardHidData(keystrokes, BTsettings)
            ' getClipboardHidData leaves the list Nothing for an empty clipboard or an unusable
            ' layout, and then nothing is sent.
            If keystrokes Is Nothing = False Then
                HidSimulation.Instance.SimulationBegin(keystrokes, BTsettings.HidSimDelay)
            End If

        End Sub

        ''' <summary>checks for <see cref="settings"/>.<b>HidTestKeystrokes</b> and starts simulation accordingly</summary>
        ''' <remarks>wraps <see cref="HidSimulation.SimulationBegin"/></remarks>
        Public Shared Sub start_HID_Test()
            If HidSimulation.Instance.IsSimulationRunning Then Exit Sub
            Dim BTsettings As BTDeviceProps = BTDeviceProps.getPairedBTDevice(currentChannel)
            ' The test needs no paired device. Without one it uses 60 as the delay, the same as
            ' the BTDeviceProps default.
            Dim speed As Integer = 60
            If BTsettings IsNot Nothing Then speed = BTsettings.HidSimDelay

            Dim keystrokes As List(Of Byte()) = Nothing
            ' The list stays Nothing when HidTestKeystrokes is empty, which skips the start below.
            getTestHidData(keystrokes)
            If keystrokes Is Nothing = False Then
                HidSimulation.Instance.SimulationBegin(keystrokes, speed)
            End If

        End Sub

        ''' <summary>stops VarioLib.<see cref="VarioLib.KeySim"/> and VarioLib.<see cref="HidSimulation"/> if running</summary>
        Public Shared Sub [stop]()
            ' stop the simulations if they are still running
            If VarioLib.KeySim.Instance.IsSimulationRunning Then VarioLib.KeySim.Instance.SimulationStop()
            ' Each simulation is stopped only if it runs, so calling stop while idle has no
            ' effect.
            If HidSimulation.Instance.IsSimulationRunning Then HidSimulation.Instance.SimulationStop()
        End Sub

#Region "c2k and c2h"
        ' begin: get der KeyStrokes aus der Zwischenablage. 
        Private Shared Sub getClipboardBrlData(ByRef keystrokes() As UInt32, ByVal BTsettings As BTDeviceProps)
            ' Converts clipboard braille or text into the UInt32 sequence for KeySim. The first
            ' pass normalizes text into s1 and records the original whitespace in s2. The second
            ' pass emits a code pair per character.
            Dim i, j As Integer
            Dim conv As BrlConverter
            Dim lst As List(Of UInt32)

            i = 0
            j = 0

            ' get clipboard
            Dim bcr As BrailleCoding.BrailleCodeObject = Nothing
            ' Inside this method the local str holds clipboard text and hides the shared strings
            ' object of the same name.
            Dim str As String = Tools.Clipboard.GetBraille(bcr)
            ' Text longer than the device's BrlSimMaxsize is cut to that many characters. Example:
            ' limit 10000 and a 12000-character clipboard sends the first 10000.
            If str.Length > BTsettings.BrlSimMaxsize Then str = str.Substring(0, BTsettings.BrlSimMaxsize)
            Dim s1 As New StringBuilder(str.Length)

            ' first run: convert text for the info-block
            Dim s2 As New StringBuilder(str.Length)  ' stores only whitespaces (this string will be overwritten for second run)
            ' prev starts as a space, so an LF at the very start is kept as its own whitespace.
            Dim prev As Char = " "
            For Each c As Char In str
                Dim code As Integer = AscW(c)
                ' 10240 to 10495 is the Unicode braille pattern block. These cells are copied
                ' unchanged.
                If code >= 10240 AndAlso code <= 10495 Then ' asc("\u2800") to asc("\u28ff")
                    i += 1
                    s1.Append(c)

                ElseIf Char.IsWhiteSpace(c) Then
                    ' A CR LF pair yields one whitespace entry, so a line break produces one cr
                    ' sequence rather than two.
                    If c = vbLf And prev = vbCr Then
                        ' ignore lf when preceeded by cr
                    Else
                        ' store all other whitespaces (spaces, tabs, cr's, ...)
                        s2.Append(c)  ' s2 stores all whitespaces
                        ' Every whitespace becomes a plain space in s1, with the original kept in
                        ' s2. Because of this, the k-th space in s1 matches the k-th character in
                        ' s2 in the second pass.
                        s1.Append(" ")
                    End If

                Else
                    ' count all other characters
                    j += 1
                    s1.Append(c)
                End If
                prev = c
            Next

            ' second run: convert into Braille
            conv = New BrlConverter(BTsettings.BrlSimProfile)
            lst = New List(Of UInt32)
            Dim k As Integer = 0
            For Each c As Char In s1.ToString
                Dim code As Integer = AscW(c)
                ' In the braille block the low 8 bits of the code point are the dot bits, one bit
                ' per dot. For example, 10243 gives 3, which is dots 1 and 2.
                If code >= 10240 AndAlso code <= 10495 Then ' asc("\u2800") to asc("\u28ff")
                    lst.Add(Convert.ToUInt32(code And 255)) ' attention: overflow if dots > 255
                    lst.Add(0)

                ElseIf c = " "c Then
                    ' s2 stores all the original whitespaces
                    Select Case s2.Chars(k)
                        ' Example: "a\r\nb" gives s1 = "a b" and s2 = CR, so the sequence becomes
                        ' the dots of a, then conv.cr, then the dots of b.
                        Case " "c : lst.AddRange(conv.spc)
                        Case vbCr, vbLf : lst.AddRange(conv.cr)
                        Case ControlChars.FormFeed : lst.AddRange(conv.ff)
                        Case vbTab : lst.AddRange(conv.tab)
                        Case Else : lst.AddRange(conv.def)
                    End Select
                    ' k advances only on spaces, which keeps it in step with the entries recorded
                    ' in s2.
                    k += 1

                Else
                    ' Other characters go through the braille table to a dot pattern. As with
                    ' cells, a 0 follows each code.
                    lst.Add(Convert.ToUInt32(Braille.Tables.char_to_dots(c)))
                    lst.Add(0)
                End If
            Next
            keystrokes = lst.ToArray()
        End Sub

        ''' <summary>
        ''' Prepares HID reports for the whole clipboard text through the device's .u2h layout. hid
        ''' is left Nothing when there is nothing to send.
        ''' </summary>
        Private Shared Sub getClipboardHidData(ByRef hid As List(Of Byte()), ByVal BTsettings As BTDeviceProps)
            Dim str As String

            str = nt.Tools.Clipboard.GetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
            ' An empty clipboard ends here with hid set to Nothing, which start_HID checks.
            If str.Length <= 0 Then
                hid = Nothing
                Exit Sub
            End If

            ' Cut to HidSimMaxsize characters, the same way the braille path uses BrlSimMaxsize.
            If str.Length > BTsettings.HidSimMaxsize Then str = str.Substring(0, BTsettings.HidSimMaxsize)

            ' A layout file that does not exist is replaced by the first available layout inside
            ' the converter.
            Dim conv As New HidConverter(BTsettings.HidSimKbdLayout)
            If conv.exists = False Then
                hid = Nothing
                Exit Sub
            End If

            ' Each character can add several 8-byte reports, and every key press is followed by a
            ' release report.
            hid = New List(Of Byte())
            conv.getHID(str, hid)
        End Sub

        ''' <summary>
        ''' Builds HID reports straight from the configured keystroke string, without a character
        ''' table.
        ''' </summary>
        Private Shared Sub getTestHidData(ByRef hid As List(Of Byte()))
            Dim ks As String = settings.HidTestKeystrokes
            ' An empty setting returns with hid unchanged, which is Nothing for the caller
            ' start_HID_Test.
            If ks = "" Then Exit Sub

            hid = New List(Of Byte())
            HidConverter.getHidFromKeystrokes(ks, hid)
        End Sub
#End Region

        ' errorhandling for VarioLib.<see cref="HidSimulation"/>
        Friend Shared Sub HidSimulationStatus(ByVal msgID As Integer, ByVal msg As String)
            ' Only connection errors reach the user. All other status IDs from the HID simulation
            ' are ignored.
            Select Case CType(msgID, VarioLib.NativeStructures.HID_MSG_ID)
                Case Is = VarioLib.NativeStructures.HID_MSG_ID.ERR_CONNECTION
                    BrailleDisplayMode.ShowMessage(str.HID_ConnectionError)
            End Select
        End Sub

#Region "c2k and c2h classes"
        ''' <summary>
        ''' Holds a character-to-keystrokes table loaded from a .u2h file and turns strings into
        ''' 8-byte HID reports. Keystroke strings use KeyName characters, with spaces separating
        ''' chords.
        ''' </summary>
        Friend Class HidConverter
            ''' <summary>
            ''' Gets a list of all available HidConverter definitions.<br/>
            ''' Call this function in order to fill <see cref="BrailleDisplayMode_Strings.HIDKbdLayoutDefault"/> (you can also hardcode a name, but then you will probably receive beeing out-dated in a newer version!)
            ''' </summary>
            ''' <returns></returns>
            Public Shared Function getNames() As List(Of String)
                ' Lists the file names, without paths, of all .u2h files in the KeySim folder,
                ' sorted. A missing folder gives an empty list.
                Dim l As New List(Of String)
                Dim d As New DirectoryInfo(Strings.Pathes.KeySim)
                If d.Exists Then
                    For Each f As FileInfo In d.GetFiles("*.u2h")
                        l.Add(f.Name)
                    Next
                    l.Sort()
                End If
                Return l
            End Function
            ''' <summary>returns the filename of the default HidConverter definition (i.e. the first one in the list as given by HidConverter.getNames)</summary>
            ''' <returns></returns>
            Private Function getDefaultFilename() As String
                ' With no .u2h files, the list is empty and indexing it throws.
                Return getNames()(0)
            End Function

            ''' <summary>
            ''' Maps each character from the table to its keystroke string. Every constructed
            ''' instance has it assigned.
            ''' </summary>
            Private dict As Dictionary(Of Char, String)
            Private placeholderKeystrokes As String

            ' tablename ist der filename des keysims aus keysim.xml
            ''' <summary>creates a new instance using a specific definition</summary>
            ''' <param name="TableFile">specifies a valid filename from <see cref="getNames"/></param>
            ''' <remarks>if filename is unknown then the default definition will be used (see <see cref="getDefaultFilename"/>)</remarks>
            Public Sub New(ByVal TableFile As String)
                ' Used for characters missing from the table. The file's entry for U+FFFD, the
                ' Unicode replacement character, overrides it when present.
                placeholderKeystrokes = "p" 'dummy value, will be overwritten
                Dim filename As String = Strings.Pathes.KeySim & "\" & TableFile
                ' An unknown table name falls back to the first sorted file name from getNames.
                If File.Exists(filename) = False Then filename = Strings.Pathes.KeySim & "\" & getDefaultFilename()

                dict = New Dictionary(Of Char, String)
                ' The file is read as UTF-16 (Encoding.Unicode), one definition per line.
                Using r As New StreamReader(filename, System.Text.Encoding.Unicode)
                    Dim c As Char
                    While r.EndOfStream = False
                        Dim hex As String = r.ReadLine()
                        Dim ks As String = ""
                        ' Only result 0 adds an entry. Results 1 and 2 are both skipped, so
                        ' malformed lines and lines without a leading hex number do not stop
                        ' loading.
                        Select Case itemfromDefinition(hex, c, ks)
                            Case 0
                                ' Dictionary.Add throws if the same character appears twice. The
                                ' constructor does not catch that, so the whole converter fails to
                                ' construct.
                                dict.Add(c, ks)
                            Case 1 ' Ignore comment, do nothing

                        End Select
                    End While
                End Using
                Dim ph As String = "p"
                If dict.TryGetValue(ChrW(&HFFFD), ph) Then placeholderKeystrokes = ph
            End Sub
            ''' <summary>creates an item of the HidConverter table from a string</summary>
            ''' <param name="definition">either a comment "# ..." or a definition "c h k"  where c is either hex-unicode (last 4 digits) or a character, h is the hid code-character and ks are keystrokes</param>
            ''' <param name="chr">unicode character to be mapped</param>
            ''' <param name="ks">keystrokes to be inserted</param>
            ''' <returns>2 on error, 1 means comment "#..." and 0 means definition "c h ks"</returns>
            ''' <remarks></remarks>
            Public Function itemfromDefinition(ByVal definition As String, ByRef chr As Char, ByRef ks As String) As Integer
                ' Parses one table line: a hex number, a space, one character, a space, then the
                ' keystrokes. A nonzero hex number is the mapped code point. A zero number means
                ' the single character after it is used instead.
                Dim number As Integer
                Dim errCode As Integer
                Dim uc As Integer = 0
                chr = ChrW(0)
                ks = ""

                ' Parse uc
                errCode = 0
                ' readHex moves errCode past the leading hex digits, so afterwards errCode is the
                ' length of that number. 0 means the line did not start with a hex digit.
                number = readHex(definition, errCode)
                ' Requiring errCode + 4 characters guarantees that the separator spaces at errCode
                ' and errCode + 2 exist and that at least one keystroke character follows.
                If (errCode = 0) Then
                    Return 2  ' Error 
                ElseIf (definition.Length < errCode + 4) Then
                    Return 2 ' Error
                ElseIf (definition(errCode) <> " "c) OrElse (definition(errCode + 2) <> " "c) Then
                    Return 2 ' Error
                End If

                ' Example: "0041 x sA" gives number 65, errCode 4, the character ChrW(65) and
                ' keystrokes "sA", while 'x' is ignored. "0 x sA" gives number 0, errCode 1 and
                ' the character 'x'.
                If (number <> 0) Then
                    chr = ChrW(number)
                Else
                    chr = definition(errCode + 1)
                End If

                ' Everything after the second space is the keystroke string, spaces included.
                ks = definition.Substring(errCode + 3)
                ' Keystrokes with any character unknown to KeyName make the line count as 1 and be
                ' skipped.
                If (checkKeyStrokes(ks)) Then
                    Return 0
                Else
                    Return 1
                End If
            End Function

            ''' <summary>
            ''' Reads hex digits from pos and returns their value. pos is left on the first non-hex
            ''' character. Example: "0041 x" returns 65 with pos 4.
            ''' </summary>
            Private Function readHex(ByVal hx As String, Optional ByRef pos As Integer = 0) As Integer
                Dim number As Integer = 0
                ' An omitted or zero pos starts at the beginning of the string.
                If pos = Nothing Then pos = 0

                While (pos < hx.Length)
                    Select Case hx.Chars(pos)
                        Case "0"c To "9"c
                            ' Each digit shifts the value one hex place: "41" gives 16 * 4 + 1 =
                            ' 65.
                            number = 16 * number + Asc(hx.Chars(pos)) - Asc("0"c)

                        Case "A"c To "F"c
                            number = 16 * number + 10 + Asc(hx.Chars(pos)) - Asc("A")

                        Case "a"c To "f"c
                            number = 16 * number + 10 + Asc(hx.Chars(pos)) - Asc("a"c)

                        Case Else
                            Return number
                    End Select
                    pos += 1
                End While
                Return number
            End Function

            ''' <summary>
            ''' Spaces are chord separators and always allowed. Every other character must be a
            ''' KeyName key.
            ''' </summary>
            Private Function checkKeyStrokes(ByVal ks As String) As Boolean
                Dim i As Char
                For Each i In ks
                    If i = " "c Then Continue For
                    If Not KeyName.isValid(i) Then Return False
                Next i
                Return True
            End Function

            ''' <summary>tells you if the converter table could be read correctly</summary>
            ''' <returns></returns>
            Public Function exists() As Boolean
                ' True whenever the dictionary was created, which the constructor does before
                ' reading the file.
                Return dict Is Nothing = False
            End Function

            ''' <summary>translates an entire String (enclosed in a hid_message) into HID-codes</summary>
            ''' <param name="str"></param>
            ''' <param name="hid">the raw data for the call to <see cref="HidSimulation.SendHidEvent"/></param>
            ''' <remarks></remarks>
            Public Sub getHID(ByVal str As String, ByRef hid As List(Of Byte()))
                ' Appends the reports for each character of str to hid, in order.
                Dim i As String
                Dim chr As Char
                For Each chr In str
                    Dim llf As Boolean = False
                    i = "" ' Hid-Keystrokes
                    ' Table entries win. Unmapped control characters below space are dropped, and
                    ' any other unmapped character sends the placeholder keystrokes.
                    llf = dict.TryGetValue(chr, i)
                    If (Not llf) Then
                        If chr < " "c Then Continue For
                        i = placeholderKeystrokes ' Placeholder
                    End If

                    ' Each character's keystrokes end with a release report, so repeated letters
                    ' are seen as separate presses.
                    getHidFromKeystrokes(i, hid)
                Next chr
            End Sub
            ''' <summary>
            ''' Turns a keystroke string into 8-byte reports: byte 0 collects modifier bits and
            ''' bytes 2 to 7 hold up to six keys. Each space ends a chord by adding its report and
            ''' an all-zero release report.
            ''' </summary>
            Public Shared Sub getHidFromKeystrokes(ByVal ks As String, ByRef hid As List(Of Byte()))
                ' Byte 1 is never written and stays 0.
                Dim HidKey() As Byte = {0, 0, 0, 0, 0, 0, 0, 0}
                Dim HidPos As Integer = 2
                Dim chr As Char
                For Each chr In ks
                    ' Example: "cA" puts 1 into byte 0 and the code of 'A' into byte 2. One report
                    ' is added, followed by a zero report.
                    If (chr = " "c) Then
                        ' Send immediate input of current HidKey
                        hid.Add(HidKey)
                        ' A fresh array is created after adding instead of clearing the old one,
                        ' because the list keeps a reference to the array just added.
                        hid.Add(New Byte() {0, 0, 0, 0, 0, 0, 0, 0})

                        ' start a new one
                        HidKey = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
                        HidPos = 2
                    ElseIf ("csaghjkl".IndexOf(chr) >= 0) Then
                        ' add the modifier (ctrl, shift, alt, ...) to the modifier byte
                        HidKey(0) = HidKey(0) Or KeyName.toHid(chr)
                    Else
                        ' Add key to HidKey
                        HidKey(HidPos) = KeyName.toHid(chr)
                        ' Keys go into bytes 2 to 7. From the seventh key on, each new key
                        ' overwrites byte 7.
                        If (HidPos < 7) Then
                            HidPos += 1
                        End If
                    End If
                    ' next char of keystring
                Next chr
                ' Finally flush HidKey
                hid.Add(HidKey)
                ' The final chord is always flushed, so an empty string still adds one zero report
                ' followed by a zero release report.
                hid.Add(New Byte() {0, 0, 0, 0, 0, 0, 0, 0})

            End Sub

            ''' <summary>static conversion of printable characters to HID-code keystrokes</summary>
            ''' <remarks></remarks>
            Public Class KeyName
                ''' <summary>
                ''' Built once when the class is first used. Lookups are case-sensitive, so 'a' and
                ''' 'A' are different entries.
                ''' </summary>
                Private Shared hid As Dictionary(Of Char, Byte) = initDict()
                ''' <summary>maps a character to corresponding HID-keycodes</summary>
                ''' <param name="keyname">can be one character or a combination of control characters (see below) followed by a character</param>
                ''' <returns></returns>
                ''' <remarks>valid control characters are (combined): 
                ''' <list type="bullet">
                ''' <listheader> c = ctrl, s = shift, a = alt, h = option, g = command(=apple?) </listheader> 
                ''' </list></remarks>
                Public Shared Function toHid(ByVal keyname As Char) As [Byte]
                    ' Unknown characters give 0, because TryGetValue leaves the default value.
                    Dim code As Byte = 0
                    hid.TryGetValue(keyname, code)
                    Return code
                End Function
                ''' <summary>checks if a char has a corresponding HID-keycode</summary>
                ''' <param name="k"></param>
                ''' <returns></returns>
                Public Shared Function isValid(ByVal k As Char) As Boolean
                    Dim res As Byte
                    Return hid.TryGetValue(k, res)
                End Function
                ' definition of keyname KEY if Apple-US-Keyboard -----------------------
                Private Shared Function initDict() As Dictionary(Of Char, [Byte])
                    ' Uppercase letters, digits and punctuation map to single key codes. Lowercase
                    ' entries are either keys ('p', 'r') or the modifier letters.
                    Dim rv As New Dictionary(Of Char, Byte)

                    rv.Add("`"c, 53)
                    rv.Add("1"c, 30)
                    rv.Add("2"c, 31)
                    rv.Add("3"c, 32)
                    rv.Add("4"c, 33)
                    rv.Add("5"c, 34)
                    rv.Add("6"c, 35)
                    rv.Add("7"c, 36)
                    rv.Add("8"c, 37)
                    rv.Add("9"c, 38)
                    rv.Add("0"c, 39)
                    rv.Add("-"c, 45)
                    rv.Add("="c, 46)
                    rv.Add("Q"c, 20)
                    rv.Add("W"c, 26)
                    rv.Add("E"c, 8)
                    rv.Add("R"c, 21)
                    rv.Add("T"c, 23)
                    rv.Add("Y"c, 28)
                    rv.Add("U"c, 24)
                    rv.Add("I"c, 12)
                    rv.Add("O"c, 18)
                    rv.Add("P"c, 19)
                    rv.Add("["c, 47)
                    rv.Add("]"c, 48)
                    rv.Add("\"c, 49)
                    rv.Add("A"c, 4)
                    rv.Add("S"c, 22)
                    rv.Add("D"c, 7)
                    rv.Add("F"c, 9)
                    rv.Add("G"c, 10)
                    rv.Add("H"c, 11)
                    rv.Add("J"c, 13)
                    rv.Add("K"c, 14)
                    rv.Add("L"c, 15)
                    rv.Add(";"c, 51)
                    rv.Add("'"c, 52)
                    rv.Add("<"c, 100)
                    rv.Add("Z"c, 29)
                    rv.Add("X"c, 27)
                    rv.Add("C"c, 6)
                    rv.Add("V"c, 25)
                    rv.Add("B"c, 5)
                    rv.Add("N"c, 17)
                    rv.Add("M"c, 16)
                    rv.Add(","c, 54)
                    rv.Add("."c, 55)
                    rv.Add("/"c, 56)

                    rv.Add("p"c, 44)
                    rv.Add("r"c, 40)
                    ' Each modifier letter has its own bit, from 1 to 128, so several can be ORed
                    ' into byte 0. For example, "cs" gives 1 Or 2 = 3.
                    rv.Add("c"c, 1)
                    rv.Add("s"c, 2)
                    rv.Add("a"c, 4)
                    rv.Add("g"c, 8)
                    rv.Add("k"c, 16)
                    rv.Add("l"c, 32)
                    rv.Add("j"c, 64)
                    rv.Add("h"c, 128)

                    Return rv
                End Function

            End Class
        End Class
#End Region

#Region "BrlConverter"
        ''' <summary>
        ''' Holds the keystroke sequences that the braille simulation uses for whitespace. The
        ''' defaults can be replaced by a .ks profile in the KeySim folder.
        ''' </summary>
        Friend Class BrlConverter
            ''' <summary>
            ''' Gets a list of all available BrlConverter definitions.
            ''' </summary>
            ''' <returns></returns>
            Public Shared Function getNames() As List(Of String)
                ' Same listing as the HID converter, but for .ks files: sorted names without
                ' paths, empty if the folder is missing.
                Dim l As New List(Of String)
                Dim d As New DirectoryInfo(Strings.Pathes.KeySim)
                If d.Exists Then
                    For Each f As FileInfo In d.GetFiles("*.ks")
                        l.Add(f.Name)
                    Next
                    l.Sort()
                End If
                Return l
            End Function
            ''' <summary>default definition for other whitespaces (from the .ks file)</summary>
            Public def As UInt32() = {&HC000, 0}
            ''' <summary>definition for space (from the .ks file)</summary>
            Public spc As UInt32() = {&HC000, 0}
            ''' <summary>definition for tab (from the .ks file)</summary>
            Public tab As UInt32() = {&HC000, 0}
            ''' <summary>definition for cr (from the .ks file)</summary>
            Public cr As UInt32() = {&HC000 Or 128, 0}
            ''' <summary>definition for ff (from the .ks file)</summary>
            Public ff As UInt32() = {&HC000 Or 128, 0}

            ''' <summary>
            ''' reads a specific definition from file
            ''' </summary>
            ''' <param name="BrlKeySimsFile">specifies a valid filename from <see cref="getNames"/></param>
            ''' <remarks></remarks>
            Public Sub New(ByVal BrlKeySimsFile As String)
                ' A missing profile leaves all five default sequences unchanged.
                Dim filename As String = Strings.Pathes.KeySim & "\" & BrlKeySimsFile
                If File.Exists(filename) Then
                    Dim r As New StreamReader(filename)
                    While r.EndOfStream = False
                        ' Lines are trimmed and compared in lower case, so "SPC:" and "spc:" both
                        ' match. Unknown lines are ignored, and a later line for the same key
                        ' replaces an earlier one.
                        Dim line As String = r.ReadLine().Trim()
                        Dim l As String = line.ToLower
                        If l.StartsWith("spc:") Then
                            spc = getDots(l.Substring(4))
                        ElseIf l.StartsWith("tab:") Then
                            tab = getDots(l.Substring(4))
                        ElseIf l.StartsWith("cr:") Then
                            cr = getDots(l.Substring(3))
                        ElseIf l.StartsWith("ff:") Then
                            ff = getDots(l.Substring(3))
                        ElseIf l.StartsWith("def:") Then
                            def = getDots(l.Substring(4))
                        End If
                    End While
                    r.Close()
                End If
            End Sub

            ''' <summary>
            ''' Parses a dot list such as "l,12" into code/0 pairs. Commas end a cell, and 1 to 8
            ''' set dot bits 0 to 7. Example: "l,12" gives {16384, 0, 3, 0}.
            ''' </summary>
            Private Function getDots(ByVal s As String) As UInt32()
                Dim lst As New List(Of UInt32)
                Dim chnr As UInt32 = 0
                Dim c As Char
                Dim i As Integer

                For Each c In s
                    ' A comma before any dot, or a second comma in a row, adds nothing, so empty
                    ' cells are never emitted.
                    If c = ","c And chnr <> 0 Then
                        lst.Add(chnr)
                        lst.Add(0)
                        chnr = 0
                    ElseIf c >= "1"c And c <= "8"c Then
                        ' add specific dot (1..8)
                        i = AscW(c) - AscW("1"c)
                        ' Digit d sets bit d - 1. Example: '8' gives 1 << 7 = 128.
                        chnr = chnr Or CUInt((1 << i) And 255)

                    ElseIf c = "l"c Or c = "L"c Or c = "9"c Then
                        ' '9' means the same as 'l', and '0' the same as 'r'. Upper-case letters
                        ' are accepted, although callers pass lower-cased text.
                        chnr = chnr Or 16384UI

                    ElseIf c = "r"c Or c = "R"c Or c = "0"c Then
                        chnr = chnr Or 32768UI
                    End If
                Next
                ' The last cell has no trailing comma and is flushed here. Text with no dots at
                ' all gives an empty array, so that whitespace then sends nothing.
                If (chnr <> 0) Then
                    lst.Add(chnr)
                    lst.Add(0)
                End If
                Return lst.ToArray()
            End Function
        End Class
#End Region

    End Class
#End Region

    ''' <summary>
    ''' Default UI texts, replaced by localized values from XmlFile when constructed. Underscore
    ''' placeholders such as _DEVICE_ are filled by the callers with String.Replace.
    ''' </summary>
    Private Class BrailleDisplayMode_Strings

        Public unknownDevice As String = "Unknown device"
        Public usb As String = "usb"
        Public bt1 As String = "bt1"
        Public bt2 As String = "bt2"
        Public bt3 As String = "bt3"
        Public bt4 As String = "bt4"
        Public startingBluetooth As String = "Starting BlueTooth..."
        Public BluetoothOff As String = "BlueTooth is off."
        Public DeviceConnected As String = "_CHANNEL_ _DEVICE_ connected"
        Public DeviceDisconnected As String = "_CHANNEL_ _DEVICE_ disconnected"
        Public SettingEmulationMode As String = "Setting emulation-mode..."
        Public MappedDevice As String = "(_DEVICE_)"  ' usually parentheses are used. but you may change this. Also translation is possible
        ''' <summary>
        ''' Filled by ShowInfoMessage. The "%" after _BATT_ is template text, not part of the charge
        ''' value.
        ''' </summary>
        Public InfoMessage As String = "_BATT_% _CHARGESTATE_ _TIME_ _DATE_"
        Public DeviceList As String = "usb: _USB_ bt1: _BT1_ bt2: _BT2_ bt3: _BT3_ bt4: _BT4_"
        ''' <summary>
        ''' Filled by BTDeviceProps.ToString. "ms" follows the delay numbers in the template.
        ''' </summary>
        Public BTDeviceInfo As String = "_NAME_ (_CHANNEL_, brl _BRLDELAY_ms, hid _HIDDELAY_ms, hid-table _HIDTABLE_)"
        Public NoChannelAssigned As String = "-"

        ''' <summary>sets the name for the default definition of <see cref="BrailleDisplayMode.keySim.HidConverter.getNames"/></summary>
        Public HIDKbdLayoutDefault As String = "Apple_US.u2h"
        Public HID_ConnectionError As String = "HID connection error"

        ''' <summary>
        ''' Unknown channels return an empty string. BTDeviceProps.ToString turns that into
        ''' NoChannelAssigned.
        ''' </summary>
        Public Function GetChannel(ByVal channel As VarioLib.BrailleDisplayMode.Channels) As String
            Select Case channel
                Case VarioLib.BrailleDisplayMode.Channels.USB
                    Return usb
                Case VarioLib.BrailleDisplayMode.Channels.BT1
                    Return bt1
                Case VarioLib.BrailleDisplayMode.Channels.BT2
                    Return bt2
                Case VarioLib.BrailleDisplayMode.Channels.BT3
                    Return bt3
                Case VarioLib.BrailleDisplayMode.Channels.BT4
                    Return bt4
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>gets the names of vibration patterns for various events</summary>
        ''' <param name="channel"></param>
        ''' <param name="connected"></param>
        ''' <returns></returns>
        ''' <remarks>The patterns are taken from <see cref="Tools.Motor.Patterns"/></remarks>
        Public Function GetMotor(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal connected As Boolean) As String
            ' USB and unknown channels return an empty pattern, which the caller takes as "no
            ' vibration".
            Dim mot As Tools.Motor.MotorPatterns = Tools.Motor.Patterns
            Select Case channel
                Case VarioLib.BrailleDisplayMode.Channels.USB
                    Return ""
                Case VarioLib.BrailleDisplayMode.Channels.BT1
                    If connected Then Return mot.bt1_connected Else Return mot.bt1_disconnected
                Case VarioLib.BrailleDisplayMode.Channels.BT2
                    If connected Then Return mot.bt2_connected Else Return mot.bt2_disconnected
                Case VarioLib.BrailleDisplayMode.Channels.BT3
                    If connected Then Return mot.bt3_connected Else Return mot.bt3_disconnected
                Case VarioLib.BrailleDisplayMode.Channels.BT4
                    If connected Then Return mot.bt4_connected Else Return mot.bt4_disconnected
                Case Else
                    Return ""
            End Select
        End Function


        ''' <summary>
        ''' The field defaults above stay in place for any string the XML file does not provide.
        ''' </summary>
        Sub New(ByVal XmlFile As String)
            FormReader.LocalizeStrings_Shared(Me, XmlFile, "BrailleDisplayMode_Strings", Nothing)
        End Sub
    End Class
    ''' <summary>
    ''' Loaded by init through FormReader.ReadUserData. DeviceEmulationMode is 0 to 2, see
    ''' SetDeviceEmulationMode.
    ''' </summary>
    Friend Class BrailleDisplayMode_Settings
        Public DeviceEmulationMode As Integer = 0
        Public MsgOnDeviceConnected As Boolean = True
        Public VibrateOnDeviceConnected As Boolean = True
        Public SwitchonBtAutomatically As Boolean = False
        Friend HidTestKeystrokes As String = ""
    End Class


#Region "BTDeviceProps"
    ''' <summary>
    ''' stores defaults for paired BT devices regarding BRL and HID Simulation (BrlConverter and HidSimulation)
    ''' </summary>
    ''' <remarks>
    ''' currently stores also the language of the device.<br/>
    ''' <note>Whether the current keysim language layout is now at a save place or not is left open.<br/>
    ''' It might better be put to Strings.LanguageInfo or UserSettings or stored with language start.DIA.keysim ... or else
    ''' </note></remarks>
    Friend Class BTDeviceProps
        Implements IComparable(Of BTDeviceProps)
        ''' <summary>
        ''' Links these settings to a Bluetooth device. Its address is the key in BDM_KeySim.xml.
        ''' </summary>
        Public BTdev As VarioLib.Bluetooth.BluetoothDevice = Nothing
        Public BrlSimProfile As String = "default"
        Public BrlSimDelay As Integer = 50
        Public BrlSimMaxsize As Integer = 10000

        ''' <summary>
        ''' Taken from the shared strings, so it follows a localized HIDKbdLayoutDefault.
        ''' </summary>
        Public HidSimKbdLayout As String = str.HIDKbdLayoutDefault
        Public HidSimDelay As Integer = 60
        Public HidSimMaxsize As Integer = 10000

        ''' <summary>
        ''' A single file holds the settings of all devices. WriteToFile rewrites it completely.
        ''' </summary>
        Private Shared ReadOnly XML_filename As String = Strings.Pathes.User & "\BDM_KeySim.xml"

        ''' <summary>retrieves a list of the currently paired BT devices</summary>
        ''' <returns></returns>
        Friend Shared Function getAllPairedBTDevices() As List(Of BTDeviceProps)
            ' Each trusted device gets its own settings object, loaded from the file, and the list
            ' is sorted by CompareTo: assigned channels first, then by name.
            Dim lst As New List(Of BTDeviceProps)
            For Each kvp As KeyValuePair(Of Int64, VarioLib.Bluetooth.BluetoothDevice) In VarioLib.Bluetooth.Devices
                If (kvp.Value.Trusted) Then
                    Dim bt As New BTDeviceProps
                    bt.BTdev = kvp.Value
                    bt.readXML()
                    lst.Add(bt)
                    bt = Nothing
                End If
            Next
            lst.Sort()
            Return lst
        End Function

        ''' <summary>gets the device that is currently connected to the specified channel as a <see cref="BTDeviceProps"/> item</summary>
        ''' <param name="channel"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function getPairedBTDevice(ByVal channel As VarioLib.BrailleDisplayMode.Channels) As BTDeviceProps
            ' Matches by device name, not address. The first trusted device with the same name as
            ' the device on the channel wins.
            Dim name As String = VarioLib.BrailleDisplayMode.GetDeviceName(channel)
            For Each kvp As KeyValuePair(Of Int64, VarioLib.Bluetooth.BluetoothDevice) In VarioLib.Bluetooth.Devices
                If kvp.Value.Trusted = False Then Continue For
                ' An empty or unknown channel name matches no device whose name differs, and then
                ' Nothing is returned.
                If name = kvp.Value.Name Then
                    Dim btp As New BTDeviceProps
                    btp.BTdev = kvp.Value
                    btp.readXML()
                    Return btp
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds the complete settings document from the given list, so devices not in the list
        ''' are dropped from the file. Returns False when deleting or saving fails.
        ''' </summary>
        Public Shared Function WriteToFile(ByVal BTDevices As List(Of BTDeviceProps)) As Boolean
            Dim fileWritten As Boolean = False

            Dim settings As New XmlDocument
            ' The UTF-16 declaration matches readXML, which reads the file with Encoding.Unicode.
            Dim xmlDeclaration As XmlDeclaration = settings.CreateXmlDeclaration("1.0", "UTF-16", Nothing)
            settings.AppendChild(xmlDeclaration)

            Dim rootElement As XmlElement = settings.CreateElement("BDM_BTDeviceSettings")
            settings.AppendChild(rootElement)

            Dim devicesElement As XmlElement = settings.CreateElement("BTDevices")
            rootElement.AppendChild(devicesElement)

            For Each dev As BTDeviceProps In BTDevices
                Dim btd As XmlElement = settings.CreateElement("BTD")
                ' The address string is the key that readXML compares against
                ' BTdev.Address.ToString.
                btd.SetAttribute("addr", dev.BTdev.Address.ToString)
                btd.SetAttribute("BrlSimProfile", dev.BrlSimProfile)
                btd.SetAttribute("BrlSimDelay", dev.BrlSimDelay.ToString)
                btd.SetAttribute("BrlSimMaxsize", dev.BrlSimMaxsize.ToString)

                btd.SetAttribute("HidSimKbdLayout", dev.HidSimKbdLayout)
                btd.SetAttribute("HidSimDelay", dev.HidSimDelay.ToString)
                btd.SetAttribute("HidSimMaxsize", dev.HidSimMaxsize.ToString)
                devicesElement.AppendChild(btd)
            Next

            Try
                ' The old file is deleted first. If saving then fails, no settings file remains.
                If File.Exists(XML_filename) Then File.Delete(XML_filename)
                settings.Save(XML_filename)
                fileWritten = True
            Catch ex As Exception
            End Try

            Return fileWritten
        End Function

        ''' <summary>loads settings for a specific device</summary>
        ''' <remarks>The address of the device is compared to the addresses of devices that are known from the file and the settings that are present are loaded.<br/>
        ''' Nonexistant settings remain at their default for the bt-device. This way accidently deleting the file only leads to data-loss, not to anything more.</remarks>
        Public Sub readXML()
            ' Overwrites the fields from the BTD entry whose addr matches this device. A missing
            ' file, a load error or no match leaves the defaults.
            If BTdev Is Nothing Then Exit Sub ' We need the address of the device to identify the information from file.

            Dim settings As New XmlDocument
            ' External references in the file are not resolved while loading.
            settings.XmlResolver = Nothing
            If File.Exists(XML_filename) Then
                ' Read as UTF-16, matching the declaration that WriteToFile writes.
                Dim f As New IO.StreamReader(XML_filename, System.Text.Encoding.Unicode)
                Dim data As String = f.ReadToEnd
                f.Close()
                Try
                    settings.LoadXml(data)
                Catch ex As Exception
                    Return
                End Try
            Else
                'file doesn't exist, return without change to the bt-device
                Exit Sub
            End If

            ' Loop through the nodes and compare.
            ' if node "BDM_BTDeviceSettings / BTDevices / BTD with address XXXXX" is found extract the information and stop reading the file.
            Dim xmlRoot As XmlElement = settings.DocumentElement
            ' An empty document or a different root element leaves the defaults.
            If xmlRoot Is Nothing Then Exit Sub
            If xmlRoot.Name <> "BDM_BTDeviceSettings" Then Exit Sub

            For Each xmlNode As XmlElement In xmlRoot.ChildNodes
                If xmlNode.Name = "BTDevices" Then
                    For Each child As XmlElement In xmlNode.ChildNodes
                        ' Every field is assigned from its attribute once the address matches.
                        ' Strings.read_int converts the numbers.
                        If child.Name = "BTD" AndAlso child.GetAttribute("addr") = BTdev.Address.ToString Then
                            BrlSimProfile = child.GetAttribute("BrlSimProfile")
                            BrlSimDelay = Strings.read_int(child.GetAttribute("BrlSimDelay"))
                            BrlSimMaxsize = Strings.read_int(child.GetAttribute("BrlSimMaxsize"))

                            HidSimKbdLayout = child.GetAttribute("HidSimKbdLayout")
                            HidSimDelay = Strings.read_int(child.GetAttribute("HidSimDelay"))
                            HidSimMaxsize = Strings.read_int(child.GetAttribute("HidSimMaxsize"))
                            Return
                        End If
                    Next
                    ' Only the first BTDevices element is searched. The method returns after it
                    ' even if no address matched.
                    Return
                End If
            Next
        End Sub

        ''' <summary>gets the (first) channel the device is assigned to</summary>
        ''' <returns></returns>
        Public Function assignedChannel() As VarioLib.BrailleDisplayMode.Channels
            ' BT1 to BT4 are checked in order, and the first channel whose device name equals this
            ' device's name is returned.
            Dim channels() As VarioLib.BrailleDisplayMode.Channels = {VarioLib.BrailleDisplayMode.Channels.BT1, _
                                                                      VarioLib.BrailleDisplayMode.Channels.BT2, _
                                                                      VarioLib.BrailleDisplayMode.Channels.BT3, _
                                                                      VarioLib.BrailleDisplayMode.Channels.BT4}
            Dim ch As VarioLib.BrailleDisplayMode.Channels
            For Each ch In channels
                If VarioLib.BrailleDisplayMode.GetDeviceName(ch) = BTdev.Name Then Return ch
            Next
            ' 0 means the device is on none of the four channels.
            Return 0
        End Function

        ''' <summary>description of this item with bt-devicename, assigned channel and default speeds for KeySim/HidSimulation</summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            ' Example with the default template, a device named Reader, no channel and the default
            ' delays: "Reader (-, brl 50ms, hid 60ms, hid-table …)".
            Dim rv As String = str.BTDeviceInfo
            Dim ch As String = str.GetChannel(assignedChannel)
            ' Unassigned devices show NoChannelAssigned instead of an empty channel name.
            If ch = "" Then ch = str.NoChannelAssigned
            rv = rv.Replace("_NAME_", BTdev.Name)
            rv = rv.Replace("_CHANNEL_", ch)
            rv = rv.Replace("_BRLDELAY_", BrlSimDelay.ToString)
            rv = rv.Replace("_HIDDELAY_", HidSimDelay.ToString)
            rv = rv.Replace("_HIDTABLE_", HidSimKbdLayout)
            Return rv
        End Function


        ''' <summary>
        ''' Sorts devices with a channel before devices without one, then alphabetically by device
        ''' name.
        ''' </summary>
        Public Function CompareTo(ByVal other As BTDeviceProps) As Integer Implements System.IComparable(Of BTDeviceProps).CompareTo
            ' Sort: first assigned Channels starting with lowest

            Dim i1 As Integer = assignedChannel()
            Dim i2 As Integer = other.assignedChannel()
            ' Values below 2, including the 0 for "no channel", become 100. This places those
            ' devices after every assigned one.
            If i1 < 2 Then i1 = 100
            If i2 < 2 Then i2 = 100

            ' Assigned devices are ordered by their channel value. Ties, including two unassigned
            ' devices, fall through to the name comparison.
            Dim icomp As Integer = i1.CompareTo(i2)
            If icomp <> 0 Then Return icomp

            ' if both devices arent assigned any channel or assigned to the same channel. In this case: sort by devicename
            Return Me.BTdev.Name.CompareTo(other.BTdev.Name)
        End Function
    End Class
#End Region

End Class
