' Builds the main settings menu form, localizes it from MainMenu.xml and Help.xml, and routes
' global device keys, power warnings and media events to settings dialogs and to braille and
' speech messages. MyNew creates the string holders and FormReader, localizes them, builds the
' help menu from a numeric structure, copies the original menu lists and hooks power and
' activation events. Settings dialogs are created on first use by accessor functions and then
' reused. AppManager_InternalMenuItem reaches the same Click handlers with a Nothing sender, and
' several handlers use that to skip moving inside the menu. LastSelectedMenuItem is the shared
' cursor: menu events update it, and ResetMenu, ShowMe and S3_long_functionality use it to decide
' where the menu reopens.
Imports nt.Kernel

Imports nt.StandardDialogs

Imports VarioLib.DeviceInfo

Friend Class ProntoMainMenu

    ''' <summary>
    ''' MyNew has to run after InitializeComponent because it localizes and reads designer-created
    ''' items such as MI_Pronto, MI_Memory and the dots and masterswitch pairs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()

    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind FormReader's menu events and AppManager's
    ''' key, wake-up and media events; both objects are assigned in MyNew.
    ''' </summary>
    Private WithEvents FormReader As FormReader
    Private WithEvents AppManager As AppManager

    Friend WithEvents MenuHelp As MenuItem
    ''' <summary>
    ''' Created once in MyNew and shown directly, unlike the dialogs below, which are created only
    ''' when first used.
    ''' </summary>
    Friend BrlDefaults As DefaultBrailleCodes

    ''' <summary>
    ''' Hold localizable texts whose field defaults are overwritten by LocalizeStrings in MyNew, so
    ''' both objects must exist before that call.
    ''' </summary>
    Private str As ProntoMainMenu_Strings
    Private str_ambient As Ambient_Strings

    ''' <summary>
    ''' Texts for ambient readings, each with a braille (_brl) and a speech (_sp) form; _X_ is
    ''' replaced by the number and _Y_ by one of the three comma-separated words in baro_rating,
    ''' picked by index 0, 1 or 2 in ShowAirPress.
    ''' </summary>
    Public Class Ambient_Strings
        Public temp_X_degree_brl As String = "_X_°C inside Pronto"
        Public temp_X_degree_sp As String = "temperature in Pronto: _X_ degree celsius"

        Public baro_X_mbar_rating_Y_brl As String = "_X_mbar air-pressure _Y_"
        Public baro_X_mbar_rating_Y_sp As String = "air-pressure _Y_, _X_ millibar"
        Public baro_rating As String = "low,medium,high"

        Public alti_X_meter_brl As String = "_X_m above sealevel"
        Public alti_X_meter_sp As String = "_X_ meter above sealevel"

        ''' <summary>
        ''' ShowCompass splits this with Strings.ConvertToWordList; entry 0 is put in front of the
        ''' spoken text and entries 1 to 16 are the directions in 22.5 degree steps.
        ''' </summary>
        Public compass_directions As String = ":north, north-north-east, north-east, east-north-east, east,east-south-east, south-east, south-south-east,south,south-south-west,south-west,west-south-west,west,west-north-west,north-west, north-north-west"

        Public temp_X_fahrenheit_brl As String = "_X_ °F inside Pronto"
        Public temp_X_fahrenheit_sp As String = "temperature in Pronto: _X_ degrees Fahrenheit."

        Public baro_X_psi_rating_Y_brl As String = "_X_ psi air-pressure _Y_"
        Public baro_X_psi_rating_Y_sp As String = "air-pressure _Y_, _X_ psi"

        Public alti_X_feet_brl As String = "_X_ ft above sealevel"
        Public alti_X_feet_sp As String = "_X_ feet above sealevel"
    End Class


    ''' <summary>
    ''' Where the menu reopens. Nothing makes ResetMenu fall back to the first enabled item of the
    ''' first top-level menu. Menu navigation events, JumpToMenuItem and SetLastSelectedMenuItem set
    ''' it, and S3_long_functionality moves it up the tree.
    ''' </summary>
    Private LastSelectedMenuItem As MenuItem = Nothing
    ''' <summary>
    ''' Filled once by RememberMenuItems with the item references in their original order.
    ''' </summary>
    Friend OrigMainMenu As ArrayList
    Friend OrigSettMenu As ArrayList
    Friend OrigGamesMenu As ArrayList
    Friend HelpMenuItems As ArrayList

    ''' <summary>
    ''' Created at runtime in HelpMenu_CreateItems and compared by reference:
    ''' HelpMenu_HideUnusedSubitems keeps it enabled, and AppManager_InternalMenuItem dispatches it.
    ''' </summary>
    Private MI_AboutPronto As MenuItem = Nothing

    ''' <summary>
    ''' Backing fields for dialogs that the matching accessor functions below create on first use.
    ''' Once created, the same instance is shown on later clicks, so a dialog keeps its state
    ''' between openings.
    ''' </summary>
    Private m_SuspSettings As AutoSuspendSettings
    Private m_MenPresentation As MenuPresentation
    Private m_Accelerators As Accelerators
    Private m_BattSettings As BatterySettings
    Private m_MsgList As MessageList
    Private m_BrlPresentation As BraillePresentation
    Private m_ControlsPres As ControlsPresentation
    Private m_BrlCursor As BrailleCursor
    Private m_MessageSett As MessageSettings
    Private m_PasswordSettings As Password
    Private m_BrlTables As BrailleTables
    Private m_Profiles As IOProfiles
    Private m_BrailleDisplayMode As frmBrailleDisplayMode
    Private m_KbdSettings As KeyboardSettings
    Private m_ClkSettings As ClockSettings
    Private m_VersionInfo As Versions
    Private m_OSMsgs As nt.OSUI.OSMsgWnd
    Private m_Updates As Updates

    Private Function ClkSettings() As ClockSettings
        If m_ClkSettings Is Nothing Then
            m_ClkSettings = New ClockSettings
        End If
        Return m_ClkSettings
    End Function
    Private Function SuspSettings() As AutoSuspendSettings
        If m_SuspSettings Is Nothing Then
            m_SuspSettings = New AutoSuspendSettings
        End If
        Return m_SuspSettings
    End Function
    Private Function BattSettings() As BatterySettings
        If m_BattSettings Is Nothing Then
            m_BattSettings = New BatterySettings
        End If
        Return m_BattSettings
    End Function
    Private Function BrlPresentation() As BraillePresentation
        If m_BrlPresentation Is Nothing Then
            m_BrlPresentation = New BraillePresentation
        End If
        Return m_BrlPresentation
    End Function
    Private Function BrlCursor() As BrailleCursor
        If m_BrlCursor Is Nothing Then
            m_BrlCursor = New BrailleCursor
        End If
        Return m_BrlCursor
    End Function
    Private Function BrlTables() As BrailleTables
        If m_BrlTables Is Nothing Then
            m_BrlTables = New BrailleTables
        End If
        Return m_BrlTables
    End Function
    Private Function KbdSettings() As KeyboardSettings
        If m_KbdSettings Is Nothing Then
            m_KbdSettings = New KeyboardSettings
        End If
        Return m_KbdSettings
    End Function
    Private Function VersionInfo() As Versions
        If m_VersionInfo Is Nothing Then
            m_VersionInfo = New Versions
        End If
        Return m_VersionInfo
    End Function

    Friend Function Updates() As Updates
        If m_Updates Is Nothing Then
            m_Updates = New Updates
        End If

        Return m_Updates
    End Function

    Friend Function MenPresentation() As MenuPresentation
        If m_MenPresentation Is Nothing Then
            m_MenPresentation = New MenuPresentation
        End If

        Return m_MenPresentation
    End Function

    Friend Function Accelerators() As Accelerators
        If m_Accelerators Is Nothing Then
            m_Accelerators = New Accelerators
        End If

        Return m_Accelerators
    End Function

    Friend Function MsgList() As MessageList
        If m_MsgList Is Nothing Then
            m_MsgList = New MessageList
        End If

        Return m_MsgList
    End Function

    Friend Function ControlsPres() As ControlsPresentation
        If m_ControlsPres Is Nothing Then
            m_ControlsPres = New ControlsPresentation
        End If

        Return m_ControlsPres
    End Function

    Private Function MessageSett() As MessageSettings
        If m_MessageSett Is Nothing Then
            m_MessageSett = New MessageSettings
        End If

        Return m_MessageSett
    End Function
    Friend Function PasswordSettings() As Password
        If m_PasswordSettings Is Nothing Then
            m_PasswordSettings = New Password
        End If

        Return m_PasswordSettings
    End Function

    Friend Function Profiles() As IOProfiles
        If m_Profiles Is Nothing Then
            m_Profiles = New IOProfiles
        End If

        Return m_Profiles
    End Function

    Private Function frmBrailleDisplayMode() As frmBrailleDisplayMode
        If m_BrailleDisplayMode Is Nothing Then
            m_BrailleDisplayMode = New frmBrailleDisplayMode
        End If
        Return m_BrailleDisplayMode
    End Function

    Private Function OSMsgs() As nt.OSUI.OSMsgWnd
        If m_OSMsgs Is Nothing Then
            m_OSMsgs = New nt.OSUI.OSMsgWnd
        End If

        Return m_OSMsgs
    End Function

    ''' <summary>
    ''' Order matters here: the string holders must exist before LocalizeStrings fills them,
    ''' FormReader before the help menu is localized through it, and the help menu before
    ''' RememberMenuItems copies the menu lists. The Activated handler is attached only after the
    ''' menu and FormReader are ready, because it calls ResetMenu and FormReader.
    ''' </summary>
    Private Sub MyNew()
        str = New ProntoMainMenu_Strings
        str_ambient = New Ambient_Strings

        'Localize MainMenu
        AppManager = New AppManager(Me)
        FormReader = New FormReader(Me, False)

        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(str, "MainMenu.xml", "")
            .LocalizeStrings(str_ambient, "MainMenu.xml", "")
        End With

        CreateAndLocalizeHelpMenu()

        RememberMenuItems()

        ConnectToPwrEvents()

        BrlDefaults = New DefaultBrailleCodes
        ControlsSettings.init()
        updateVisibility()


        'menu item to show details concerning allocating available memory by the system
        MI_Memory.Enabled = Config.EditLocalize

        'Change to Braille Cursor: Change to Braille Cursor for grade 2 braille
        MI_BrlCursorGrade2.Enabled = False

        StorageMedia.On_Startup()

        AddHandler Me.Activated, AddressOf ProntoMainMenu_Activated
    End Sub


    ''' <summary>
    ''' Show is called only when hidden, but the form is always brought to the front and made
    ''' the active form, which takes the keys and gets the Activated event.
    ''' </summary>
    Friend Sub ShowMe()
        If Not Me.Visible Then
            Me.Show()
        End If
        Me.BringToFront()
        FormReader.MakeActive()
    End Sub
    ''' <summary>
    ''' Announces the menu only while power status is on. The menu position and both enable pairs
    ''' are refreshed on every activation, so they match settings that changed while another form
    ''' was active.
    ''' </summary>
    Private Sub ProntoMainMenu_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Power.Status = Power.enStatus.IsOn Then
            ProntoMenu_Msg()
            FormReader.GotInfo()
        End If

        ResetMenu()
        updateVisibility()
    End Sub
    ''' <summary>
    ''' Keeps each pair of opposite commands mutually exclusive: only the item that would change the
    ''' current setting is enabled. For example, with SixDotsOnly True only MI_ShowDots7and8 can be
    ''' chosen.
    ''' </summary>
    Friend Sub updateVisibility()
        If Braille.BrailleSettings.SixDotsOnly Then
            MI_HideDots7and8.Enabled = False
            MI_ShowDots7and8.Enabled = True
        Else
            MI_HideDots7and8.Enabled = True
            MI_ShowDots7and8.Enabled = False
        End If

        If Braille.BrailleSettings.MasterswitchComputerbraille Then
            MI_MasterswitchCB_On.Enabled = False
            MI_MasterswitchCB_Off.Enabled = True
        Else
            MI_MasterswitchCB_On.Enabled = True
            MI_MasterswitchCB_Off.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' If no item in that first menu is enabled, no jump is made.
    ''' </summary>
    Private Sub ResetMenu()
        If LastSelectedMenuItem Is Nothing Then
            'select first enabled menu item
            Dim item As MenuItem
            For Each item In CType(MainMenu1.MenuItems(0), Menu).MenuItems
                If item.Enabled Then
                    FormReader.JumpToMenuItem(item)
                    Exit For
                End If
            Next
        Else
            FormReader.JumpToMenuItem(LastSelectedMenuItem)
        End If
    End Sub
    ''' <summary>
    ''' Returns the ancestor of mi that sits directly under MI_Pronto, or mi itself if it already
    ''' does. The walk goes up only while the parent's exact runtime type name is MenuItem. Reaching
    ''' the main menu or any other parent before MI_Pronto yields Nothing, as does a Nothing
    ''' argument. Example: for MI_Help1_2 the walk passes MI_Help1 and returns MenuHelp.
    ''' </summary>
    Private Function MenuRoot(ByVal mi As MenuItem) As MenuItem
        If mi Is Nothing Then
            Return Nothing
        Else
            Dim item As MenuItem = mi
            While True
                If (Not item.Parent Is Nothing) AndAlso _
                    item.Parent.GetType.Name = "MenuItem" Then

                    Dim parent As MenuItem
                    parent = CType(item.Parent, MenuItem)

                    If parent Is MI_Pronto Then
                        Return item
                    Else
                        item = parent
                    End If
                Else
                    Return Nothing
                End If
            End While
        End If
    End Function

    ''' <summary>
    ''' Only sets FormReader's flag; callers follow it with GotInfo, ResetMenu or ShowActiveControl.
    ''' </summary>
    Private Sub ProntoMenu_Msg()
        FormReader.FlagMenuChange = True
    End Sub

    ''' <summary>
    ''' Copies the current item references into new lists, so later changes to the live menus do not
    ''' alter these copies of the original order; calling it again replaces all three lists.
    ''' </summary>
    Private Sub RememberMenuItems()
        OrigMainMenu = New ArrayList
        Dim item As MenuItem
        For Each item In CType(Me.Menu.MenuItems(0), Menu).MenuItems
            OrigMainMenu.Add(item)
        Next
        OrigSettMenu = New ArrayList
        'Original ProntoSettings list

        For Each item In MenuSettings.MenuItems
            OrigSettMenu.Add(item)
        Next
        OrigGamesMenu = New ArrayList
        'Original ProntoGames list
        For Each item In MenuGames.MenuItems
            OrigGamesMenu.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' Records mi first, so that if the form has to be shown, ResetMenu in the Activated handler
    ''' already targets mi. The final jump covers the case where the form was already active.
    ''' </summary>
    Friend Sub JumpToMenuItem(ByVal mi As MenuItem)
        LastSelectedMenuItem = mi
        If Not FormReader.Active Then
            ShowMe()
        End If

        FormReader.JumpToMenuItem(LastSelectedMenuItem)
    End Sub

    Friend Function GetLocMenuList() As ArrayList
        Return FormReader.LocMenuList
    End Function

    Friend Sub SetLastSelectedMenuItem(ByVal mi As MenuItem)
        LastSelectedMenuItem = mi
    End Sub

    Private Sub MI_Signaling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Signaling.Click
        Signals.Show()
    End Sub
    Private Sub MI_BrlPresentation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlPresentation.Click
        Me.BrlPresentation.Show()
    End Sub
    Private Sub MI_BrlCursorRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlCursorRead.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.read)
    End Sub
    Private Sub MI_BrlCursorEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlCursorEdit.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.edit)
    End Sub
    Private Sub MI_BrlCursorGrade2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlCursorGrade2.Click
        BrlCursor.Show(Braille.clsBrlOutDev.enCursorMode.input_grade2)
    End Sub
    Private Sub MI_BrlDefaultCodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlDefaultCodes.Click
        BrlDefaults.Show()
    End Sub
    Private Sub MI_BrlStandardTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrlStandardTables.Click
        Me.BrlTables.Show(False)
    End Sub

    ''' <summary>
    ''' A Nothing sender marks a call from AppManager_InternalMenuItem, and then the menu cursor is
    ''' not moved onto the opposite item. The setting is saved at once through Braille.SaveUserData,
    ''' and the enable pair is swapped the same way updateVisibility would.
    ''' </summary>
    Private Sub MI_HideDots7and8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_HideDots7and8.Click
        Braille.BrailleSettings.SixDotsOnly = True
        Braille.SaveUserData()
        MI_HideDots7and8.Enabled = False
        MI_ShowDots7and8.Enabled = True
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_ShowDots7and8)
        End If
        MsgBox.ShowHint(str.Sp_HideDots7and8, MsgBox.enHintType.hint)
        FormReader.GotInfo()

    End Sub
    ''' <summary>
    ''' Mirror of MI_HideDots7and8_Click with the setting and the two items reversed.
    ''' </summary>
    Private Sub MI_ShowDots7and8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ShowDots7and8.Click
        Braille.BrailleSettings.SixDotsOnly = False
        Braille.SaveUserData()
        MI_HideDots7and8.Enabled = True
        MI_ShowDots7and8.Enabled = False
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_HideDots7and8)
        End If
        MsgBox.ShowHint(str.Sp_ShowDots7and8, MsgBox.enHintType.hint)
        FormReader.GotInfo()

    End Sub
    ''' <summary>
    ''' FormReader's selection is moved to the Off item before On is disabled, so it is not left on
    ''' the item being disabled. With a Nothing sender the menu is not navigated; instead, if
    ''' present, the active control of FormReader's active form is notified through
    ''' MasterSwitchComputerBrailleChanged.
    ''' </summary>
    Private Sub MI_MasterswitchCB_On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MasterswitchCB_On.Click
        Braille.BrailleSettings.MasterswitchComputerbraille = True
        Braille.SaveUserData()
        MI_MasterswitchCB_Off.Enabled = True
        If FormReader.SelectedMenuItem Is MI_MasterswitchCB_On Then
            FormReader.SelectedMenuItem = MI_MasterswitchCB_Off
        End If
        MI_MasterswitchCB_On.Enabled = False
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_MasterswitchCB_Off)
        Else
            If Not FormReader.ActiveForm() Is Nothing AndAlso Not FormReader.ActiveForm.ActiveControl Is Nothing Then
                FormReader.ActiveForm.ActiveControl.MasterSwitchComputerBrailleChanged()
            End If
        End If

        ' The hint is skipped when the localized text is blank, so a translation can silence it.
        If str.Sp_MasterswitchCB_on.Trim.Length > 0 Then
            MsgBox.ShowHint(str.Sp_MasterswitchCB_on, MsgBox.enHintType.hint)
        End If
        FormReader.GotInfo()
    End Sub

    ''' <summary>
    ''' Mirror of MI_MasterswitchCB_On_Click with the roles of the two items swapped.
    ''' </summary>
    Private Sub MI_MasterswitchCB_Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MasterswitchCB_Off.Click
        Braille.BrailleSettings.MasterswitchComputerbraille = False
        Braille.SaveUserData()
        MI_MasterswitchCB_On.Enabled = True
        If FormReader.SelectedMenuItem Is MI_MasterswitchCB_Off Then
            FormReader.SelectedMenuItem = MI_MasterswitchCB_On
        End If
        MI_MasterswitchCB_Off.Enabled = False
        If Not sender Is Nothing Then
            JumpToMenuItem(MI_MasterswitchCB_On)
        Else
            If Not FormReader.ActiveForm Is Nothing AndAlso Not FormReader.ActiveForm.ActiveControl Is Nothing Then
                FormReader.ActiveForm.ActiveControl.MasterSwitchComputerBrailleChanged()
            End If
        End If
        If str.Sp_MasterswitchCB_off.Trim.Length > 0 Then
            MsgBox.ShowHint(str.Sp_MasterswitchCB_off, MsgBox.enHintType.hint)
        End If
        FormReader.GotInfo()
    End Sub
    ''' <summary>
    ''' One shared ControlsPresentation dialog serves all control types; the Presentation object
    ''' passed in selects which settings it edits.
    ''' </summary>
    Private Sub ShowControlsPresentation(ByVal sett As ControlsSettings.Presentation)
        ControlsPres().Show(sett)
    End Sub
    Private Sub MI_MenuPresentation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MenuPresentation.Click
        Me.MenPresentation().Show()
    End Sub

    Private Sub MI_Accelerators_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Accelerators.Click
        Me.Accelerators().Show()
    End Sub

    Private Sub MI_MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MenuItem.Click
        ShowControlsPresentation(ControlsSettings.Menu_Settings)
    End Sub

    Private Sub MI_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Button.Click
        ShowControlsPresentation(ControlsSettings.BT_Settings)
    End Sub

    Private Sub MI_CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CheckBox.Click
        ShowControlsPresentation(ControlsSettings.CB_Settings)
    End Sub

    Private Sub MI_TextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_TextBox.Click
        ShowControlsPresentation(ControlsSettings.TB_Settings)
    End Sub

    Private Sub MI_TextBoxReadonly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_TextBoxReadonly.Click
        ShowControlsPresentation(ControlsSettings.TBReadonly_Settings)
    End Sub

    Private Sub MI_ListBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ListBox.Click
        ShowControlsPresentation(ControlsSettings.LB_Settings)
    End Sub

    Private Sub MI_File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_File.Click
        ShowControlsPresentation(ControlsSettings.FLB_File_Settings)
    End Sub
    Private Sub MI_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Folder.Click
        ShowControlsPresentation(ControlsSettings.FLB_Folder_Settings)
    End Sub
    Private Sub MI_Password_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Password.Click
        Me.PasswordSettings.Show()
    End Sub

    Private Sub MI_Messages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Messages.Click
        Me.MessageSett.Show()
    End Sub
    Private Sub MI_Keyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Keyboard.Click
        Me.KbdSettings.Show()
    End Sub
    Private Sub MI_DateTime_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MI_DateTime.Click
        Me.ClkSettings.Show()
    End Sub

    Private Sub MI_AutoSuspend_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MI_AutoSuspend.Click
        Me.SuspSettings.Show()
    End Sub
    Private Sub MI_Battery_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MI_Battery.Click
        Me.BattSettings.Show()
    End Sub
    Private Sub MI_Profiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Profiles.Click
        Me.Profiles.Show()
    End Sub
    ''' <summary>
    ''' Unlike the settings dialogs, this window and the alarm debug window are created new on each
    ''' click.
    ''' </summary>
    Private Sub MI_Memory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
        Dim ramForm As RAM = New RAM
        ramForm.Show()
    End Sub
    Private Sub MI_DebugAlarms_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MI_DebugAlarms.Click
        Dim d As frmAlarmDebugWindow = New frmAlarmDebugWindow
        d.Show()
    End Sub
    Private Sub MI_BrailleDisplayMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrailleDisplayMode.Click
        frmBrailleDisplayMode.Show()
    End Sub

    ''' <summary>
    ''' The items must exist before LocalizeAdditionalMenu runs. Hiding comes after it because
    ''' HelpMenu_HideUnusedSubitems reads each item's link through FormReader.Item.
    ''' </summary>
    Private Sub CreateAndLocalizeHelpMenu()
        MenuHelp = New MenuItem
        MI_Pronto.MenuItems.Add(MenuHelp)
        MenuHelp.Text = "help"

        HelpMenu_CreateItems()
        FormReader.LocalizeAdditionalMenu(MenuHelp, "Help.xml", "HelpMenu_Menu")
        HelpMenu_HideUnusedItems()
    End Sub
    ''' <summary>
    ''' HelpMenuStructure is a comma list with one number per top-level help entry: 0 makes the
    ''' entry itself clickable, and n above 0 gives it n clickable subitems. Example: the default
    ''' 5,2,0 yields MI_Help1 with MI_Help1_1 to MI_Help1_5, MI_Help2 with two subitems and a
    ''' clickable MI_Help3, followed by MI_AboutPronto.
    ''' </summary>
    Private Sub HelpMenu_CreateItems()
        Dim deb As String = ""

        'load helpmenu structure
        Dim cfg As New clsXMLCfgFile
        ' In localization-edit mode the file is saved, so a missing structure key is written with
        ' its default.
        cfg.OpenConfigInfo(nt.Strings.Pathes.Localize(-1) + "\Help.xml")
        deb = cfg.GetOrInitString("HelpMenu_Settings", "HelpMenuStructure", "5,2,0")
        If Config.EditLocalize Then
            cfg.SaveConfigInfo()
        End If

        'calculate helpmenu structure
        Dim p() As String = deb.Split(","c)

        Dim cnt As Integer = 1
        ' A non-numeric entry throws before its item is added and is skipped, but cnt still
        ' advances, which leaves a gap in the numbering: 5,x,0 gives MI_Help1 and MI_Help3. A
        ' negative count adds the entry with neither subitems nor a click handler.
        For Each n As String In p
            Try
                Dim items As Integer = Convert.ToInt32(n)
                Dim mI As New MenuItem
                mI.Text = ("MI_Help" + cnt.ToString())
                MenuHelp.MenuItems.Add(mI)
                If items = 0 Then
                    AddHandler mI.Click, _
                        AddressOf Me.HelpMenu_ItemClick
                Else
                    Dim nr As Integer
                    For nr = 1 To items
                        Dim subI As New MenuItem
                        subI.Text = (mI.Text + ("_" + nr.ToString))
                        mI.MenuItems.Add(subI)
                        AddHandler subI.Click, _
                            AddressOf Me.HelpMenu_ItemClick
                    Next
                End If
            Catch ex As Exception
            End Try
            cnt += 1
        Next

        MI_AboutPronto = New MenuItem
        MI_AboutPronto.Text = "MI_AboutPronto"
        MenuHelp.MenuItems.Add(MI_AboutPronto)
        AddHandler MI_AboutPronto.Click, _
            AddressOf Me.MI_AboutPronto_Click

        ' The sentinel default separates a missing key from a present one; only a missing key gets
        ' the About entry's default written and the file saved.
        If cfg.GetConfigInfoStr("HelpMenu_Menu", "_MI_AboutPronto", "test") = "test" Then
            cfg.GetOrInitString("HelpMenu_Menu", "_MI_AboutPronto", "About Pronto!{sc}B'v'7890,Q'v'sc")
            cfg.SaveConfigInfo()
        End If
    End Sub

    ''' <summary>
    ''' In localization-edit mode nothing is disabled, so every entry stays as created.
    ''' MI_AboutPronto is always counted, so countSubitems is at least 1 whenever the recursion
    ''' runs.
    ''' </summary>
    Private Sub HelpMenu_HideUnusedItems()
        Dim countSubitems As Integer = 0
        If Not Config.EditLocalize Then
            HelpMenu_HideUnusedSubitems(MenuHelp, countSubitems)

            If countSubitems > 0 Then
                MenuHelp.Enabled = True
            Else
                MenuHelp.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recursive. A leaf is enabled only if its localization data yields a non-empty help link, a
    ''' submenu only if at least one of its children ends up enabled, and MI_AboutPronto in every
    ''' case. count receives the number of enabled direct children, and each submenu gets its own
    ''' counter c. Example: a MI_Help2 whose two subitems both lack links is disabled and adds
    ''' nothing to its parent's count.
    ''' </summary>
    Private Sub HelpMenu_HideUnusedSubitems(ByVal Parent As MenuItem, ByRef count As Integer)
        For Each current As MenuItem In CType(Parent, Menu).MenuItems


            Dim showItem As Boolean = False
            Dim c As Integer = 0

            If current Is MI_AboutPronto Then
                showItem = True
            ElseIf CType(current, Menu).MenuItems.Count > 0 Then
                HelpMenu_HideUnusedSubitems(current, c)
                showItem = c > 0
            Else
                Dim lo As FormReader.clsLocData = FormReader.Item(current)

                If Not lo Is Nothing Then
                    showItem = Not (lo.HelpMenu_GetLink(ProntoDeviceTypes.unknown) = "")
                End If
            End If

            If showItem Then
                current.Enabled = True
                count += 1
            Else
                current.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' The link from the item's localization data is treated as a file path. An existing file is
    ''' passed to AppManager.OfferFile; otherwise an error beep and a file-not-found warning follow.
    ''' Items without localization data do nothing.
    ''' </summary>
    Private Sub HelpMenu_ItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Boolean = False

        Dim lo As FormReader.clsLocData = FormReader.Item(CType(sender, MenuItem))

        If Not lo Is Nothing Then
            If System.IO.File.Exists(lo.HelpMenu_GetLink(ProntoDeviceTypes.unknown)) Then
                AppManager.OfferFile(lo.HelpMenu_GetLink(ProntoDeviceTypes.unknown), Nothing, f)
            Else
                Audio.beep(Audio.enBeep.err, False)
                MsgBox.ShowHint(str.Sp_FileNotFound, MsgBox.enHintType.warning)
            End If
        End If
    End Sub

    Private Sub MI_AboutPronto_Click(ByVal sender As Object, ByVal e As EventArgs)
        VersionInfo.Show()
    End Sub
    ''' <summary>
    ''' consumed starts True and is reset to False for any key not handled here, so callers can pass
    ''' the key on. D25 toggles the volume unless the active form's pF is of type
    ''' clsAppTFBrailleDisp. If reading that type throws, for example with no active form, the name
    ''' is empty and D25 is handled. The S4 chords apply only on devices without their own volume
    ''' control.
    ''' </summary>
    Friend Sub GFunctions(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        Dim Use_S4_S1_keys As Boolean = True
        If Config.DeviceHasVolumeControl() Then
            Use_S4_S1_keys = False
        End If

        Dim pf_type_Name As String
        Try
            pf_type_Name = FormReader.ActiveForm.pF.GetType.Name
        Catch ex As Exception
            pf_type_Name = ""
        End Try

        consumed = True
        If ie.DeviceKeyString = "D25" AndAlso pf_type_Name <> "clsAppTFBrailleDisp" Then
            'Taste F3 neu belegt, da diese bei PDW zu Problemen führt
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
            toggle_volume()
        ElseIf Use_S4_S1_keys = True Then
            ' B keys pressed with S4 pick one of eight fixed levels, index 0 to 7 into
            ' SetMasterVolume's table; B37S4 and B68S4 step down and up.
            Select Case ie.DeviceKeyString
                Case "B7S4"
                    set_volume(0)
                Case "B3S4"
                    set_volume(1)
                Case "B2S4"
                    set_volume(2)
                Case "B1S4"
                    set_volume(3)
                Case "B4S4"
                    set_volume(4)
                Case "B5S4"
                    set_volume(5)
                Case "B6S4"
                    set_volume(6)
                Case "B8S4"
                    set_volume(7)

                Case "B37S4"
                    set_volume(-1) 'volume down
                Case "B68S4"
                    set_volume(-2)    'volume up

                Case Else
                    consumed = False
            End Select
        Else
            consumed = False
        End If
    End Sub
    ''' <summary>
    ''' Runs only if no earlier handler consumed the key; B1S1 to B8S1 select profiles 1 to 8.
    ''' </summary>
    Friend Sub GFunctions2(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        'die following functions can also be used in other modes
        If Not consumed Then
            consumed = True
            Select Case ie.DeviceKeyString


                Case "B1S1"
                    Me.Profiles.UseProfile(1)
                Case "B2S1"
                    Me.Profiles.UseProfile(2)
                Case "B3S1"
                    Me.Profiles.UseProfile(3)
                Case "B4S1"
                    Me.Profiles.UseProfile(4)
                Case "B5S1"
                    Me.Profiles.UseProfile(5)
                Case "B6S1"
                    Me.Profiles.UseProfile(6)
                Case "B7S1"
                    Me.Profiles.UseProfile(7)
                Case "B8S1"
                    Me.Profiles.UseProfile(8)

                Case Else
                    consumed = False
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The value is treated as Celsius, converted when Fahrenheit is configured, then rounded to
    ''' one decimal in the app's culture. Example: 21.5 becomes 32 + 1.8 * 21.5 = 70.7, which fills
    ''' _X_ in the Fahrenheit texts.
    ''' </summary>
    Private Sub ShowTemp(ByVal temp As Double)
        Dim speech As String
        Dim brl As String

        If Config.Ambient_Fahrenheit Then
            temp = 32.0 + 1.8 * temp
        End If
        Dim t As String = System.Math.Round(temp, 1).ToString(Strings.MyCultureInfo)

        If Config.Ambient_Fahrenheit Then
            speech = str_ambient.temp_X_fahrenheit_sp.Replace("_X_", t)
            brl = str_ambient.temp_X_fahrenheit_brl.Replace("_X_", t)
        Else
            speech = str_ambient.temp_X_degree_sp.Replace("_X_", t)
            brl = str_ambient.temp_X_degree_brl.Replace("_X_", t)
        End If
        MsgBox.ShowMessage(brl, speech, MsgBox.enMessageType.SKey)
    End Sub
    Private Sub ShowAirPress(ByVal p_norm As Double)
        'input p must be in [mbar]

        Dim speech As String
        Dim brl As String

        Dim rating As String
        Dim p As String
        Dim p_conv As Double

        'convert
        If Config.Ambient_psi Then
            ' Factor from millibar to psi. Example: 1013.25 mbar gives about 14.696, which the
            ' two-decimal rounding below shows as 14.7.
            p_conv = 0.014503773773375084 * p_norm
        Else
            p_conv = p_norm
        End If

        'Rating
        'from a meteorologic classification released by DFS)
        'low: less than 990 mbar
        'medium: 990 - 1029 mbar
        'high: 1030 mbar and more

        'localize
        p = System.Math.Round(p_conv, 2).ToString(Strings.MyCultureInfo)
        ' The thresholds are applied to p_norm, so the rating is the same in both units; for
        ' example, 1013.25 picks entry 1. baro_rating needs at least three comma-separated entries
        ' or this indexing fails.
        If (p_norm < 990) Then
            rating = str_ambient.baro_rating.Split(","c)(0)
        ElseIf (p_norm < 1030) Then
            rating = str_ambient.baro_rating.Split(","c)(1)
        Else
            rating = str_ambient.baro_rating.Split(","c)(2)
        End If


        If Config.Ambient_psi Then
            speech = str_ambient.baro_X_psi_rating_Y_sp.Replace("_X_", p).Replace("_Y_", rating)
            brl = str_ambient.baro_X_psi_rating_Y_brl.Replace("_X_", p).Replace("_Y_", rating)
        Else
            speech = str_ambient.baro_X_mbar_rating_Y_sp.Replace("_X_", p).Replace("_Y_", rating)
            brl = str_ambient.baro_X_mbar_rating_Y_brl.Replace("_X_", p).Replace("_Y_", rating)
        End If
        MsgBox.ShowMessage(brl, speech, MsgBox.enMessageType.SKey)
    End Sub

    ''' <summary>
    ''' The value is treated as meters; with feet configured it is scaled by feet per meter and
    ''' rounded to one decimal, so 100 m becomes 328.1.
    ''' </summary>
    Private Sub ShowAlti(ByVal alti As Double)
        If Config.Ambient_feet Then
            alti = 3.2808398950131235 * alti
        End If
        Dim a As String = System.Math.Round(alti, 1).ToString(Strings.MyCultureInfo)

        Dim brl As String
        Dim speech As String

        If Config.Ambient_feet Then
            speech = str_ambient.alti_X_feet_sp.Replace("_X_", a)
            brl = str_ambient.alti_X_feet_brl.Replace("_X_", a)
        Else
            speech = str_ambient.alti_X_meter_sp.Replace("_X_", a)
            brl = str_ambient.alti_X_meter_brl.Replace("_X_", a)
        End If
        MsgBox.ShowMessage(brl, speech, MsgBox.enMessageType.SKey)
    End Sub
    ''' <summary>
    ''' Maps a heading in degrees, 0 to below 360, to one of 16 directions, each 22.5 degrees wide
    ''' and centred on its direction.
    ''' </summary>
    Private Sub ShowCompass(ByVal comp As Double)
        Dim brl As String
        Dim dirlist As ArrayList

        dirlist = Strings.ConvertToWordList(str_ambient.compass_directions)
        Dim rosecount As Integer
        ' Adding half a sector (11.25) and rounding to the nearest integer shifts the sector edges
        ' so that the first direction covers roughly 348.75 to 11.25 degrees; results of 360 or
        ' more wrap back once.
        rosecount = Convert.ToInt32(comp + 11.25)
        If (rosecount >= 360) Then
            rosecount -= 360
        End If
        'from the complete rose, we select the cardinal and semicardinal directions
        rosecount = (10 * rosecount \ 225) + 1
        brl = CStr(dirlist(rosecount))

        ' Speech puts entry 0 of the list before the direction; braille shows the direction alone.
        Dim s As String = CStr(dirlist(0)) + " " + CStr(dirlist(rosecount))
        MsgBox.ShowMessage(brl, s, MsgBox.enMessageType.SKey)
    End Sub
    ''' <summary>
    ''' When volume changes are announced, pending normal-priority speech is cut and a busy beep
    ''' follows the change; otherwise the level is set without sound.
    ''' </summary>
    Private Sub set_volume(ByVal vol As Integer)
        If Audio.Manager.SpeakVolumeChanges() Then
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
            SetMasterVolume(vol)
            Audio.beep(Audio.enBeep.busy, False)
        Else
            SetMasterVolume(vol)
            Audio.SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' vol 0 to 7 selects a fixed percentage from vols, so 3 gives 60; -1 and -2 step down or up by
    ''' 5. Any other value falls outside the table and raises an index error.
    ''' </summary>
    Private Sub SetMasterVolume(ByVal vol As Integer)
        Dim vols() As Integer = {10, 25, 45, 60, 75, 83, 90, 100}

        If vol = -1 Then
            Audio.Mixer.MasterVolume -= 5
        ElseIf vol = -2 Then
            Audio.Mixer.MasterVolume += 5
        Else
            Audio.Mixer.MasterVolume = vols(vol)
        End If
        Audio.SaveSettings()
    End Sub

    Private Sub toggle_volume()
    End Sub

    ''' <summary>
    ''' The same text goes to braille and speech; the S4 long-pattern setting chooses between the
    ''' long and short time formatter.
    ''' </summary>
    Private Sub show_time()
        Dim t As Date
        t = VarioLib.Clock.LocalTime

        Dim str As String
        If DateTime.Settings.S4_UseLongTimePattern Then
            str = DateTime.Time2HMSStr(t)
        Else
            str = DateTime.Time2HMStr(t)
        End If

        MsgBox.ShowMessage(str, str, MsgBox.enMessageType.SKey)
    End Sub

    ''' <summary>
    ''' Same scheme as show_time, with the long-date setting choosing the date formatter.
    ''' </summary>
    Private Sub show_date()
        Dim t As Date
        t = VarioLib.Clock.LocalTime

        Dim str As String
        If DateTime.Settings.S4_UseLongDatePattern Then
            str = DateTime.Date2LStr(t)
        Else
            str = DateTime.Date2Str(t)
        End If

        MsgBox.ShowMessage(str, str, MsgBox.enMessageType.SKey)
    End Sub

    ''' <summary>
    ''' Builds the battery message from the charge value. An uncalibrated battery gets the
    ''' Approximately prefix. _CHARGESTATE_ is filled only on AC power, with the preserve text when
    ''' not charging and the quick-charge text when charging; on battery it is empty.
    ''' </summary>
    Private Sub speak_accu()
        Dim n As String = Power.Charge().ToString
        Dim modi As String = ""

        If VarioLib.Battery.CurrentState.CalibrationStatus <> VarioLib.Battery.CalibtrationStates.calibrated Then n = Strings.General.Approximately + n

        If ProntoLib2.PowerManagement.ACPower Then
            If Not ProntoLib2.PowerManagement.Charging Then
                modi = Power.Power_Strings.accu_preservecharge 'power saving 
            Else
                modi = Power.Power_Strings.accu_quickcharge
            End If
        End If
        Dim t As String
        Dim brl As String
        t = Power.Power_Strings.accu_X_percent_CHARGESTATE_sp.Replace("_X_", n).Replace("_CHARGESTATE_", modi)
        brl = Power.Power_Strings.accu_X_percent_CHARGESTATE_brl.Replace("_X_", n).Replace("_CHARGESTATE_", modi)

        MsgBox.ShowMessage(brl, t, MsgBox.enMessageType.SKey)
    End Sub


#Region " Power-Management "

    ''' <summary>
    ''' Called once from MyNew, so each warning is handled once per event.
    ''' </summary>
    Private Sub ConnectToPwrEvents()
        AddHandler Power.LoBattWarning, AddressOf Me.ON_LoBattWarning
        AddHandler Power.ShutDownWarning, AddressOf Me.ON_ShutDownWarning
    End Sub
    Private Sub ON_LoBattWarning(ByVal percent As Integer)
        Dim t As String
        Dim brl As String
        ' Negative percentages are shown as 0.
        If percent < 0 Then
            percent = 0
        End If
        t = Power.Power_Strings.accu_warn_X_percent_sp.Replace("_X_", percent.ToString)
        brl = Power.Power_Strings.accu_warn_X_percent_brl.Replace("_X_", percent.ToString)
        MsgBox.ShowMessage(brl, t, MsgBox.enMessageType.warning)
    End Sub
    Private Sub ON_ShutDownWarning(ByVal level As Integer)

        Dim t As String = ""
        Dim brl As String = ""
        ' Level 0 warns of a coming switch-off and level 1 of an immediate one; any other level
        ' leaves both texts empty but still calls ShowMessage.
        Select Case level
            Case 0
                t = Power.Power_Strings.accu_switchoff_soon_sp
                brl = Power.Power_Strings.accu_switchoff_soon_brl
            Case 1
                t = Power.Power_Strings.accu_switchoff_now_sp
                brl = Power.Power_Strings.accu_switchoff_now_brl
        End Select
        MsgBox.ShowMessage(brl, t, MsgBox.enMessageType.warning)
    End Sub

#End Region

    ''' <summary>
    ''' Keys already consumed elsewhere are skipped. For S3 and S4, count is the number of presses:
    ''' one S3 opens the menu if FormReader is inactive and two speak the battery state; one S4
    ''' shows the time and two the date. Other press counts are returned unconsumed, while long and
    ''' very long S4 presses stay consumed with no action.
    ''' </summary>
    Private Sub AppManager_On_GlobalKeys(ByVal ie As nt.Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        If consumed Then Exit Sub 'Keine zweite Verarbeitung
        consumed = True

        Select Case ie.DeviceKeyString
            Case "S3"
                ' A long S3 calls AppManager.SwitchOn(False) before climbing the menu tree.
                If ie.IsPressedLong Then
                    AppManager.SwitchOn(False)
                    S3_long_functionality()
                Else
                    Select Case ie.count
                        Case 1
                            If Not FormReader.Active Then
                                FormReader.SwitchMenu()
                            End If
                        Case 2
                            speak_accu()
                        Case Else
                            consumed = False
                    End Select
                End If

            ' S23 reannounces and resets the menu when this form already has focus; otherwise it
            ' brings the form forward.
            Case "S23"
                AppManager.SwitchOn(False)
                If Me.Focused Then
                    ProntoMenu_Msg()
                    FormReader.GotInfo()
                    ResetMenu()
                Else
                    ShowMe()
                End If
            Case "S4"
                If ie.IsPressedVeryLong Then
                    'Reserved
                Else
                    If ie.IsPressedLong Then
                        'Reserved: Will be used by the OneKeyMenuSystem
                    Else
                        Select Case ie.count
                            Case 1
                                show_time()
                            Case 2
                                show_date()
                            Case Else
                                consumed = False
                        End Select
                    End If
                End If
            ' Other keys are offered as main menu shortcuts, but only while power is on; consumed
            ' is cleared first so the shortcut check decides.
            Case Else
                consumed = False
                If Power.Status = Power.enStatus.IsOn Then
                    FormReader.check_MainMenuShortcuts(ie, consumed)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' With this form focused: if the last item is already top-level or has no top-level ancestor,
    ''' the selection is cleared so ResetMenu jumps to the first enabled item; otherwise it moves to
    ''' that ancestor, and the menu is reannounced. Without focus: inside the help menu the deeper
    ''' selection is kept, and elsewhere it moves to its top-level ancestor, which can be Nothing,
    ''' before ShowMe reopens the form.
    ''' </summary>
    Friend Sub S3_long_functionality()
        Dim newSelMenuItem As MenuItem = Me.MenuRoot(LastSelectedMenuItem)

        If Me.Focused Then
            'Menu is open in shell, me is active --> close pronto and return to shell-menu

            If newSelMenuItem Is Nothing OrElse newSelMenuItem Is LastSelectedMenuItem Then
                LastSelectedMenuItem = Nothing
            Else
                LastSelectedMenuItem = newSelMenuItem
            End If

            ProntoMenu_Msg()
            ResetMenu()
            FormReader.ShowActiveControl(FormReader.enPresentationType.FormGotFocus, True, True, False)
        Else
            'the menu is open, but te user used a method refering to the topmost
            'level, so avoiding to leave the actual context
            ' --> retain lastselectedmenuitem

            'but: if this is the "help"-menu, we want to leave
            If newSelMenuItem Is MenuHelp Then
            Else
                LastSelectedMenuItem = Me.MenuRoot(LastSelectedMenuItem)
            End If
            ShowMe()
        End If
    End Sub

    ''' <summary>
    ''' Only unhandled make codes, that is key presses rather than releases, are checked against
    ''' main menu shortcuts, and only while power is on.
    ''' </summary>
    Private Sub AppManager_On_GlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys) Handles AppManager.On_GlobalPS2Keys
        If e.Handled Then
        ElseIf e.IsMakeCode And Power.Status = Power.enStatus.IsOn Then
            Dim pressedKey As Keys = e.KeyData
            FormReader.check_MainMenuShortcuts(e)
        End If
    End Sub

    ''' <summary>
    ''' Runs the matching Click handler with a Nothing sender, which the dots and masterswitch
    ''' handlers take as a call from outside the menu. Items not listed here, such as MI_Memory,
    ''' MI_DebugAlarms or the generated help items, are ignored.
    ''' </summary>
    Friend Sub AppManager_InternalMenuItem(ByVal mi As MenuItem)
        If mi Is MI_Signaling Then
            MI_Signaling_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlPresentation Then
            MI_BrlPresentation_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorRead Then
            MI_BrlCursorRead_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorEdit Then
            MI_BrlCursorEdit_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlCursorGrade2 Then
            MI_BrlCursorGrade2_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlDefaultCodes Then
            MI_BrlDefaultCodes_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrlStandardTables Then
            MI_BrlStandardTables_Click(Nothing, Nothing)
        ElseIf mi Is MI_HideDots7and8 Then
            MI_HideDots7and8_Click(Nothing, Nothing)
        ElseIf mi Is MI_ShowDots7and8 Then
            MI_ShowDots7and8_Click(Nothing, Nothing)
        ElseIf mi Is MI_MasterswitchCB_On Then
            MI_MasterswitchCB_On_Click(Nothing, Nothing)
        ElseIf mi Is MI_MasterswitchCB_Off Then
            MI_MasterswitchCB_Off_Click(Nothing, Nothing)
        ElseIf mi Is MI_MenuPresentation Then
            MI_MenuPresentation_Click(Nothing, Nothing)
        ElseIf mi Is MI_Accelerators Then
            MI_Accelerators_Click(Nothing, Nothing)
        ElseIf mi Is MI_MenuItem Then
            MI_MenuItem_Click(Nothing, Nothing)
        ElseIf mi Is MI_Button Then
            MI_Button_Click(Nothing, Nothing)
        ElseIf mi Is MI_CheckBox Then
            MI_CheckBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_TextBox Then
            MI_TextBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_TextBoxReadonly Then
            MI_TextBoxReadonly_Click(Nothing, Nothing)
        ElseIf mi Is MI_ListBox Then
            MI_ListBox_Click(Nothing, Nothing)
        ElseIf mi Is MI_File Then
            MI_File_Click(Nothing, Nothing)
        ElseIf mi Is MI_Folder Then
            MI_Folder_Click(Nothing, Nothing)
        ElseIf mi Is MI_Password Then
            MI_Password_Click(Nothing, Nothing)
        ElseIf mi Is MI_Messages Then
            MI_Messages_Click(Nothing, Nothing)
        ElseIf mi Is MI_Keyboard Then
            MI_Keyboard_Click(Nothing, Nothing)
        ElseIf mi Is MI_DateTime Then
            MI_DateTime_Click(Nothing, Nothing)
        ElseIf mi Is MI_AutoSuspend Then
            MI_AutoSuspend_Click(Nothing, Nothing)
        ElseIf mi Is MI_Battery Then
            MI_Battery_Click(Nothing, Nothing)
        ElseIf mi Is MI_BrailleDisplayMode Then
            MI_BrailleDisplayMode_Click(Nothing, Nothing)
        ElseIf mi Is MI_Profiles Then
            MI_Profiles_Click(Nothing, Nothing)
        ElseIf mi Is MI_AboutPronto Then
            MI_AboutPronto_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub AppManager_On_WakeUp() Handles AppManager.On_WakeUp
        StorageMedia.On_WakeUp()
    End Sub

    Private Sub AppManager_On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean) Handles AppManager.On_MediaChanged
        StorageMedia.On_MediaChanged(Path, inserted)
    End Sub

    Private Class StorageMedia

        Public Shared Sub On_Startup()
        End Sub

        Public Shared Sub On_WakeUp()
        End Sub

        ''' <summary>
        ''' Acts only on insertion and when Tools.Version.Compare_OS reports the OS at or above the
        ''' given version. A cardid.wav in the medium's root is played after current audio is
        ''' stopped, and a warning follows if a test write fails.
        ''' </summary>
        Public Shared Sub On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean)

            If inserted AndAlso Tools.Version.Compare_OS("2.0.0.25") >= 0 Then
                Dim cardIdFile As String = Path + System.IO.Path.DirectorySeparatorChar + "cardid.wav"

                If System.IO.File.Exists(cardIdFile) Then
                    nt.Audio.ShutUp()
                    nt.Audio.play_wav_or_mp3(cardIdFile, False)
                End If

                If IsWriteProtected(Path) Then
                    MsgBox.ShowMessage(Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.warning)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tests by writing. It takes the first free name among WriteProtectionTest_1.tmp, _2.tmp
        ''' and so on, writes a short UTF-16 text, closes the file and deletes it. Any exception
        ''' along the way, not only write protection, makes the result True, and the catch also
        ''' tries to remove a partly created file.
        ''' </summary>
        Private Shared Function IsWriteProtected(ByVal Path As String) As Boolean
            Dim filebase As String = Path + System.IO.Path.DirectorySeparatorChar + "WriteProtectionTest_"
            Dim filename As String
            Dim counter As Integer = 0

            filename = ""
            Try
                Do
                    counter += 1
                    filename = filebase + counter.ToString + ".tmp"
                Loop While System.IO.File.Exists(filename)

                ' Append creates the file if it is missing; the inner Finally closes the stream
                ' even if writing fails.
                Dim fs As New System.IO.FileStream(filename, System.IO.FileMode.Append)
                Try
                    Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Unicode)
                    sw.Write("WriteProtectionTest".ToCharArray)
                    sw.Close()
                Finally
                    fs.Close()
                End Try

                System.IO.File.Delete(filename)
                Return False
            Catch ex As System.Exception
                Try
                    If System.IO.File.Exists(filename) Then
                        System.IO.File.Delete(filename)
                    End If
                Catch
                End Try
            End Try

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Default texts that LocalizeStrings in MyNew overwrites from MainMenu.xml.
    ''' </summary>
    Private Class ProntoMainMenu_Strings
        Public ProntoMsg As String = "Pronto-menu"
        Public Sp_SpeechOn As String = "Speech on"
        Public Sp_SpeechOff As String = "Speech off"
        Public Sp_VolumeUp As String = "up"
        Public Sp_VolumeDown As String = "down"
        Public Sp_Volume As String = "volume"
        Public Sp_FileNotFound As String = "file not found"
        Public Sp_HideDots7and8 As String = "dots 7 and 8 are hidden"
        Public Sp_ShowDots7and8 As String = "dots 7 and 8 are shown"
        Public Sp_MasterswitchCB_on As String = "Masterswitch Computerbraille on"
        Public Sp_MasterswitchCB_off As String = "Masterswitch Computerbraille off"
    End Class

    ''' <summary>
    ''' After a menu closes while FormReader is still active, the cursor goes back to
    ''' LastSelectedMenuItem or to the first enabled item.
    ''' </summary>
    Private Sub FormReader_ON_MenuClosed(ByVal manually As Boolean) Handles FormReader.ON_MenuClosed
        If FormReader.Active Then
            ResetMenu()
        End If
    End Sub

    ''' <summary>
    ''' Tracks navigation in LastSelectedMenuItem. Jumping by typed characters is allowed only for
    ''' items whose grandparent is MenuHelp, such as MI_Help1_2; a direct child of MenuHelp does not
    ''' qualify. A parent that is not a MenuItem makes the cast throw, which is caught and counts as
    ''' not a help item.
    ''' </summary>
    Private Sub FormReader_ON_MenuItemChanged(ByVal mi As MenuItem) Handles FormReader.ON_MenuItemChanged
        If Not mi Is Nothing Then
            LastSelectedMenuItem = mi

            Dim IsHelpItem As Boolean = False
            Try
                If Not mi.Parent Is Nothing AndAlso CType(mi.Parent, MenuItem).Parent Is MenuHelp Then
                    IsHelpItem = True
                End If
            Catch ex As Exception
            End Try

            If IsHelpItem Then
                FormReader.Menu_AllowJumpByCharInput(True)
            Else
                FormReader.Menu_AllowJumpByCharInput(False)
            End If
        End If
    End Sub
End Class
