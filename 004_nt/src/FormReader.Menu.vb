Imports System.Text.RegularExpressions

Partial Public Class FormReader

    ''' <summary>
    ''' Localized data of a control or menu item. Item texts follow the designer notation
    ''' "&amp;label [accelerator keys]{sc}shortcut,shortcut", e.g. "&amp;file f+B9B8" or
    ''' "About{sc}B'v'7890,Q'v'sc": f+B9B8 is the chord of f with keys 9 and 8, B'v'7890 the dots of
    ''' v with 7, 8, 9 and 0, Q'v'sc the PC key v with Shift and Ctrl, "-" no shortcut.
    ''' </summary>
    Public Class clsLocData
        Public braille As String = ""
        Public speech As String = ""
        Public AutoSpeech As String = ""
        Public help As String = ""
        ''' <summary>The accelerator keys as written, e.g. "f+B9B8".</summary>
        Public accelerator As String = ""
        ''' <summary>The shortcuts as written after {sc}.</summary>
        Public shortcut As String = ""
        Friend AccChar As Char
        Friend Name As String = ""
        Friend Label As String = ""
        Friend Own As Boolean
        Friend link As String = ""
        Friend mi As MenuItem

        ''' <summary>The help text; with the keyboard known, the shortcuts of that keyboard follow it.</summary>
        Public Function GetHelp(ByVal speech As Boolean, ByVal issuingKeyboard As enIssuingKeyboard) As String
            Dim sc As String = ShortcutText(issuingKeyboard <> enIssuingKeyboard.PS2Keyboard, issuingKeyboard <> enIssuingKeyboard.BrailleKeyboard)
            If help = "" OrElse sc = "" Then Return help
            Return help & " " & sc
        End Function

        ''' <summary>The file a help menu item opens, from key "_name_Link" (or "_name_Link_device"); relative to the help folder.</summary>
        Public Function HelpMenu_GetLink(ByVal dev As VarioLib.DeviceInfo.ProntoDeviceTypes) As String
            If link = "" Then Return ""
            If link.StartsWith("\") Then Return link
            Return Strings.Pathes.Help & "\" & link
        End Function

        ''' <summary>The accelerator as the braille line shows it, or "" while the setting hides it.</summary>
        Friend Function AccelText() As String
            If AccChar = Nothing OrElse Not Accelerators.settings.ShowAcceleratorsInBraille Then Return ""
            Return Strings.General.Brl_AccelPrefix & AccChar & Strings.General.Brl_AccelPostfix
        End Function

        Friend Function ShortcutText(ByVal brl As Boolean, ByVal qwert As Boolean) As String
            Dim l As New List(Of String)
            For Each s As String In shortcut.Split(","c)
                s = s.Trim()
                If s = "" Then Continue For
                If s.StartsWith("Q") Then
                    If qwert Then l.Add(s.Substring(1))
                ElseIf brl Then
                    l.Add(KeyString(s))
                End If
            Next
            Return String.Join(Strings.Localization.B_Shortcut_OR, l.ToArray())
        End Function

        Friend Function IsShortcut(ByVal ie As Keyboard.clsDeviceKeys) As Boolean
            For Each s As String In shortcut.Split(","c)
                s = s.Trim()
                If s <> "" AndAlso Not s.StartsWith("Q") AndAlso ie.IsCommand(KeyString(s)) Then Return True
            Next
            Return False
        End Function

        Friend Function IsShortcut(ByVal e As Keyboard.clsPS2Keys) As Boolean
            For Each s As String In shortcut.Split(","c)
                s = s.Trim()
                If s.StartsWith("Q") AndAlso e.IsCommand(s.Substring(1)) Then Return True
            Next
            Return False
        End Function

        Friend Function IsAccelerator(ByVal ie As Keyboard.clsDeviceKeys) As Boolean
            Return accelerator <> "" AndAlso ie.IsCommand(KeyString(accelerator))
        End Function
    End Class

    ''' <summary>
    ''' Turns "f+B9B8" and "B'd'98" into the key string of the chord ("B91248", "B91458"); strings
    ''' already in that form, such as "B9D1", stay as they are.
    ''' </summary>
    Friend Shared Function KeyString(ByVal t As String) As String
        Dim ch As String = Nothing
        If t.Length > 2 AndAlso t(1) = "+"c Then
            ch = t(0)
            t = t.Substring(2)
        End If
        Dim m As Match = Regex.Match(t, "^B'(.)'(.*)$")
        If m.Success Then
            ch = m.Groups(1).Value
            t = "B" & m.Groups(2).Value
        End If
        If Not Regex.IsMatch(t, "^(B\d*)+$") Then Return t
        Dim digits As String = t.Replace("B", "")
        Dim dots As Integer = 0
        If ch IsNot Nothing Then dots = Braille.Tables.char_to_dots(ch(0))
        Dim sb As New System.Text.StringBuilder("B")
        For Each d As Char In "9012345678"
            If digits.Contains(d) OrElse (d <> "9"c AndAlso d <> "0"c AndAlso (dots And (1 << (AscW(d) - AscW("1"c)))) <> 0) Then sb.Append(d)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Splits an item text into label, accelerator keys and shortcuts.</summary>
    Friend Shared Sub ParseText(ByVal ld As clsLocData, ByVal text As String)
        Dim sc As String = ""
        Dim i As Integer = text.IndexOf("{sc}")
        If i >= 0 Then
            sc = text.Substring(i + 4).Trim()
            text = text.Substring(0, i)
        End If
        text = text.TrimEnd()
        Dim j As Integer = text.LastIndexOf(" "c)
        Dim acc As String = text.Substring(j + 1)
        If Regex.IsMatch(acc, "^(\S\+)?(B\d+)+$") Then
            text = If(j < 0, "", text.Substring(0, j).TrimEnd())
        Else
            acc = ""
        End If
        ld.Label = text
        SetLabel(ld, text)
        ld.accelerator = acc
        ld.shortcut = If(sc = "-", "", sc)
    End Sub

#Region "menu"
    Private MenuData As New Dictionary(Of MenuItem, clsLocData)
    Private _MenuOpened As Boolean = False
    Private _SelectedMenuItem As MenuItem
    Private JumpByChar As Boolean = False
    ''' <summary>Set before a menu is shown anew: the next item is shown with its menu name.</summary>
    Public FlagMenuChange As Boolean = False

    ''' <summary>Reads the items of the form's menu; a form that shows only a menu keeps it open.</summary>
    Private Sub InitMenu()
        If pF.Menu Is Nothing Then Return
        Dim names As New Dictionary(Of MenuItem, String)
        For Each fi As Reflection.FieldInfo In pF.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            If GetType(MenuItem).IsAssignableFrom(fi.FieldType) Then
                Dim mi As MenuItem = CType(fi.GetValue(pF), MenuItem)
                If mi IsNot Nothing AndAlso Not names.ContainsKey(mi) Then names.Add(mi, fi.Name.TrimStart("_"c))
            End If
        Next
        For Each mi As MenuItem In pF.Menu.MenuItems
            AddMenu(mi, names)
        Next
        If Not HasControls() Then _MenuOpened = True
    End Sub

    ''' <summary>A form without controls to focus shows only its menu, which then stays open.</summary>
    Private Function HasControls() As Boolean
        For Each cc As clsControl In ctrls
            If Not TypeOf cc.C Is Label Then Return True
        Next
        Return False
    End Function

    Private Sub AddMenu(ByVal mi As MenuItem, ByVal names As Dictionary(Of MenuItem, String))
        Dim ld As New clsLocData
        ld.mi = mi
        ld.Own = True
        If names IsNot Nothing AndAlso names.ContainsKey(mi) Then ld.Name = names(mi) Else ld.Name = mi.Text
        ParseText(ld, mi.Text)
        mi.Text = ld.Label
        MenuData(mi) = ld
        For Each child As MenuItem In mi.MenuItems
            AddMenu(child, names)
        Next
    End Sub

    ''' <summary>The localized data of a menu item; items added later (e.g. by apps) are read on first use.</summary>
    Public Function Item(ByVal mi As MenuItem) As clsLocData
        If mi Is Nothing Then Return Nothing
        Dim ld As clsLocData = Nothing
        If Not MenuData.TryGetValue(mi, ld) Then
            ld = New clsLocData
            ld.mi = mi
            ld.Name = mi.Text
            ParseText(ld, mi.Text)
            mi.Text = ld.Label
            MenuData(mi) = ld
        End If
        Return ld
    End Function

    ''' <summary>The data of all items of the form's menu, in menu order.</summary>
    Public ReadOnly Property LocMenuList() As ArrayList
        Get
            Dim l As New ArrayList
            If pF.Menu IsNot Nothing Then AddToList(pF.Menu, l)
            Return l
        End Get
    End Property

    Private Sub AddToList(ByVal m As Menu, ByVal l As ArrayList)
        For Each mi As MenuItem In m.MenuItems
            l.Add(Item(mi))
            AddToList(mi, l)
        Next
    End Sub

    Public ReadOnly Property MenuOpened() As Boolean
        Get
            Return _MenuOpened
        End Get
    End Property

    Public Property SelectedMenuItem() As MenuItem
        Get
            Return _SelectedMenuItem
        End Get
        Set(ByVal value As MenuItem)
            _SelectedMenuItem = value
            RaiseEvent ON_MenuItemChanged(value)
        End Set
    End Property

    Public Sub Menu_AllowJumpByCharInput(ByVal allow As Boolean)
        JumpByChar = allow
    End Sub

    ''' <summary>Opens the menu at mi and shows it.</summary>
    Public Sub JumpToMenuItem(ByVal mi As MenuItem)
        If mi Is Nothing Then Return
        If Not _MenuOpened Then
            _MenuOpened = True
            RaiseEvent ON_MenuOpened()
        End If
        SelectedMenuItem = mi
        If Active Then PresentMenuItem()
    End Sub

    Private Sub OpenMenu()
        FlagMenuChange = True
        Dim first As MenuItem = FirstEnabled(pF.Menu)
        If first Is Nothing Then Return
        If pF.Menu.MenuItems.Count = 1 AndAlso first.MenuItems.Count > 0 Then first = FirstEnabled(first)
        JumpToMenuItem(first)
    End Sub

    Private Sub CloseMenu(ByVal manually As Boolean)
        If HasControls() Then _MenuOpened = False
        RaiseEvent ON_MenuClosed(manually)
        If Not _MenuOpened AndAlso Active Then ShowActiveControl(enPresentationType.ControlGotFocus, True, True, False)
    End Sub

    ''' <summary>Opens or closes the menu of the active form.</summary>
    Public Shared Sub SwitchMenu()
        Dim f As FormReader = ActiveForm
        If f Is Nothing OrElse f.pF.Menu Is Nothing Then Return
        If f.MenuOpened Then f.CloseMenu(True) Else f.OpenMenu()
    End Sub

    Private Shared Function FirstEnabled(ByVal m As Menu) As MenuItem
        For Each mi As MenuItem In m.MenuItems
            If mi.Enabled AndAlso mi.Visible Then Return mi
        Next
        Return Nothing
    End Function

    ''' <summary>Shows the selected item by the MenuItem template.</summary>
    Private Sub PresentMenuItem()
        Dim mi As MenuItem = _SelectedMenuItem
        If mi Is Nothing Then Return
        ControlsSettings.init()
        Dim ld As clsLocData = Item(mi)
        Dim status As String = ""
        If Not mi.Enabled Then status = Strings.MenuControl.Brl_not_available
        If mi.MenuItems.Count > 0 Then status = (status & " " & Strings.MenuControl.Brl_has_submenu).Trim()
        If mi.Checked Then status = (Strings.CheckboxControl.Brl_checked & " " & status).Trim()
        Dim menuname As String = ""
        If FlagMenuChange AndAlso TypeOf mi.Parent Is MenuItem Then menuname = Item(CType(mi.Parent, MenuItem)).braille
        FlagMenuChange = False
        Dim p As Menu = mi.Parent
        Dim index As String = (mi.Index + 1).ToString, count As String = If(p Is Nothing, "1", p.MenuItems.Count.ToString)
        Dim s As MenuPresentation.MenuPresentation_Settings = MenuPresentation.settings
        Dim sc As String = ld.ShortcutText(s.ShowScBraille OrElse s.ShowScDevice, s.ShowScQwert)
        Dim acc As String = ld.AccelText()
        Dim label As String = ld.braille, content As String = ""
        Dim cc As New clsControl(Me, pF)
        cc.LocData = ld
        RaiseEvent ON_BrailleOut(cc, content, label)
        Show(FillTemplate(ControlsSettings.Menu_Settings, label, acc, status, sc, menuname, index, count, content), -1)
    End Sub

    ''' <summary>Menu keys from the braille keyboard (ie) or the PC keyboard (e).</summary>
    Private Sub MenuKey(ByVal ie As Keyboard.clsDeviceKeys, ByVal e As Keyboard.clsPS2Keys)
        Dim mi As MenuItem = _SelectedMenuItem
        If mi Is Nothing Then
            OpenMenu()
            Return
        End If
        Dim p As Menu = mi.Parent
        Dim sib As New List(Of MenuItem)
        For Each m As MenuItem In p.MenuItems
            If m.Visible Then sib.Add(m)
        Next
        Dim i As Integer = sib.IndexOf(mi)
        With Keyboard.Commands
            If IsCmd(ie, e, .Menu_Prev) Then
                JumpToMenuItem(sib((i - 1 + sib.Count) Mod sib.Count))
            ElseIf IsCmd(ie, e, .Menu_Next) Then
                JumpToMenuItem(sib((i + 1) Mod sib.Count))
            ElseIf IsCmd(ie, e, .Menu_First) Then
                JumpToMenuItem(sib(0))
            ElseIf IsCmd(ie, e, .Menu_Last) Then
                JumpToMenuItem(sib(sib.Count - 1))
            ElseIf IsCmd(ie, e, .Menu_OpenChild) Then
                If mi.MenuItems.Count > 0 AndAlso mi.Enabled Then Activate(mi) Else Audio.beep(Audio.enBeep.err, False)
            ElseIf IsCmd(ie, e, .Menu_ActivateItem) Then
                Activate(mi)
            ElseIf IsCmd(ie, e, .Menu_MoveToParent) Then
                If TypeOf p Is MenuItem AndAlso TypeOf CType(p, MenuItem).Parent Is MenuItem Then
                    FlagMenuChange = True
                    JumpToMenuItem(CType(p, MenuItem))
                Else
                    CloseMenu(True)
                End If
            ElseIf IsCmd(ie, e, .Menu_Close) OrElse IsCmd(ie, e, .Button_ActivateCancelButton) Then
                CloseMenu(True)
            ElseIf ie IsNot Nothing AndAlso MenuShortcut(ie) Then
            Else
                ' A character selects the item with that accelerator and runs it, or with jumping
                ' allowed moves to the next item starting with it.
                Dim ch As Char = Nothing
                If ie IsNot Nothing AndAlso ie.finger_keys_only() Then ch = ie.brl_char
                If e IsNot Nothing AndAlso e.IsCharacter() Then ch = e.Character
                If ch = Nothing Then Return
                ch = Char.ToLower(ch)
                For k As Integer = 1 To sib.Count
                    Dim m As MenuItem = sib((i + k) Mod sib.Count)
                    Dim ld As clsLocData = Item(m)
                    If JumpByChar AndAlso ld.braille <> "" AndAlso Char.ToLower(ld.braille(0)) = ch Then
                        JumpToMenuItem(m)
                        Return
                    ElseIf Not JumpByChar AndAlso ld.AccChar <> Nothing AndAlso Char.ToLower(ld.AccChar) = ch Then
                        JumpToMenuItem(m)
                        Activate(m)
                        Return
                    End If
                Next
                Audio.beep(Audio.enBeep.err, False)
            End If
        End With
    End Sub

    Private Shared Function IsCmd(ByVal ie As Keyboard.clsDeviceKeys, ByVal e As Keyboard.clsPS2Keys, ByVal cmd As String) As Boolean
        If ie IsNot Nothing Then Return ie.IsCommand(cmd)
        Return e.IsCommand(cmd)
    End Function

    ''' <summary>An item with a submenu opens it; any other enabled item closes the menu and runs.</summary>
    Private Sub Activate(ByVal mi As MenuItem)
        If Not mi.Enabled Then
            Audio.beep(Audio.enBeep.err, False)
        ElseIf mi.MenuItems.Count > 0 Then
            FlagMenuChange = True
            JumpToMenuItem(mi.MenuItems(0))
        Else
            CloseMenu(False)
            mi.PerformClick()
        End If
    End Sub

    ''' <summary>Main-menu shortcuts (device keys), checked while any app is active.</summary>
    Public Sub check_MainMenuShortcuts(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        For Each ld As clsLocData In LocMenuList
            If ld.IsShortcut(ie) Then
                RunShortcut(ld)
                consumed = True
                Return
            End If
        Next
    End Sub

    Public Sub check_MainMenuShortcuts(ByVal e As Keyboard.clsPS2Keys)
        For Each ld As clsLocData In LocMenuList
            If ld.IsShortcut(e) Then
                RunShortcut(ld)
                e.Handled = True
                Return
            End If
        Next
    End Sub

    ''' <summary>The main menu's own items run through its internal dispatcher, items of apps by click.</summary>
    Private Sub RunShortcut(ByVal ld As clsLocData)
        If _MenuOpened AndAlso HasControls() Then CloseMenu(False)
        If Not ld.mi.Enabled Then
            Audio.beep(Audio.enBeep.err, False)
        ElseIf ld.Own AndAlso TypeOf pF Is ProntoMainMenu Then
            CType(pF, ProntoMainMenu).AppManager_InternalMenuItem(ld.mi)
        Else
            ld.mi.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Shortcuts are converted on each use with the current braille table, so after a profile
    ''' change only the shown item is renewed.
    ''' </summary>
    Public Shared Sub UpdateMenuShortcuts()
        GotInfo_Shared(True, False, False)
    End Sub

    ''' <summary>Accelerators and shortcuts of the form's own menu while it is closed.</summary>
    Private Function MenuShortcut(ByVal ie As Keyboard.clsDeviceKeys) As Boolean
        If pF.Menu Is Nothing Then Return False
        For Each ld As clsLocData In LocMenuList
            If ld.IsAccelerator(ie) Then
                FlagMenuChange = True
                JumpToMenuItem(ld.mi)
                If ld.mi.MenuItems.Count = 0 Then Activate(ld.mi)
                Return True
            ElseIf ld.IsShortcut(ie) Then
                RunShortcut(ld)
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
