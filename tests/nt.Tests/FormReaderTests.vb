Imports System.Windows.Forms
Imports nt
Imports K = nt.NT_keys

''' <summary>FormReader: braille line, device and PC keys, menus, messages, localization and user data.</summary>
Public Class FormReaderTests
    ''' <summary>
    ''' Last text the program sent to the internal braille device, trimmed. All tests here share it,
    ''' so each assertion reads what the latest step wrote.
    ''' </summary>
    Private Shared Line As String = ""
    ''' <summary>
    ''' The device object the NewData handler was attached to. Watch keeps it so that at most one
    ''' handler is added per device object.
    ''' </summary>
    Private Shared Watched As nt.Braille.clsBrlOutDev

    ''' <summary>
    ''' Every test here needs the program started. Start returns at once after its first run, so the
    ''' order in which test classes load does not matter.
    ''' </summary>
    Shared Sub New()
        MenuProgram.Start()
    End Sub

    ''' <summary>Line follows what the program puts on the braille line; a hint left by another test is ended.</summary>
    Private Shared Sub Watch()
        ' A hint from an earlier test would hold the line. An Escape key event handed to it is
        ' expected to end it, so that Line then follows the form under test.
        If nt.FormReader.UnobtrusiveMessage.IsActive() Then nt.FormReader.UnobtrusiveMessage.PS2KeyInfo(New nt.Keyboard.clsPS2Keys(True, Keys.Escape, Nothing, False, False, False))
        ' A device already watched is skipped so the handler is not added twice. A second handler
        ' would set Line twice for each output.
        If Watched Is nt.Braille.BrlDev_intern Then Return
        Watched = nt.Braille.BrlDev_intern
        ' The handler takes four arguments and keeps only the text, trimmed, so the Contains
        ' checks ignore padding.
        AddHandler Watched.NewData, Sub(txt, c, ms, ml) Line = txt.Trim()
    End Sub

    ''' <summary>
    ''' Builds a device-key event with only the given key bits set. It is handed to FormReader's
    ''' shared key entry, the way a key from the device arrives.
    ''' </summary>
    Private Shared Sub Press(ByVal k As K)
        Dim ie As New nt.Keyboard.clsDeviceKeys
        ie.device_keys = k
        nt.FormReader.ProntoKeyInfo(ie)
    End Sub

    ''' <summary>A PC key pressed and released on the active form, as X delivers it under Xvfb.</summary>
    Private Shared Sub PcKey(ByVal k As Keys)
        ' Keys go to whichever form FormReader holds as active, which need not be a form the test
        ' created.
        Dim f As Form = nt.FormReader.ActiveForm.pF
        For Each ev As String In {"OnKeyDown", "OnKeyUp"}
            ' OnKeyDown and OnKeyUp are protected members of Control, so they are found by
            ' reflection with the Instance and NonPublic flags. They are invoked on the form, down
            ' before up.
            GetType(Control).GetMethod(ev, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New KeyEventArgs(k)})
        Next
    End Sub

    Private Shared Sub FocusOn(ByVal c As Control)
        ' At most six steps are taken. The loop stops as soon as the active control is c, and the
        ' assertion below fails the test if six steps did not reach it.
        For i As Integer = 1 To 6
            If nt.FormReader.ActiveForm.ActiveControl.C Is c Then Exit For
            Press(K.L Or K.dot4 Or K.dot6)  ' Dialog_Next
        Next
        Assert.Same(c, nt.FormReader.ActiveForm.ActiveControl.C)
    End Sub

    ''' <summary>
    ''' Builds a form with one top menu holding two items. Each item's Click handler appends its
    ''' text, with the ampersand removed, to clicked, so the list shows which items ran and in what
    ''' order.
    ''' </summary>
    Private Shared Function MenuForm(ByVal clicked As List(Of String)) As Form
        Dim f As New Form
        f.Menu = New MainMenu
        Dim root As MenuItem = f.Menu.MenuItems.Add("menu")
        For Each t As String In {"&alpha{sc}B9D1", "&beta b+B9B8"}
            Dim mi As MenuItem = root.MenuItems.Add(t)
            AddHandler mi.Click, Sub(s, e) clicked.Add(CType(s, MenuItem).Text.Replace("&", ""))
        Next
        Return f
    End Function

    <Fact>
    Public Sub TheMenuIsWalkedAndRunByDeviceKeys()
        Watch()
        Dim clicked As New List(Of String)
        Dim f As Form = MenuForm(clicked)
        Dim fr As New nt.FormReader(f, False)
        f.Show()
        Try
            ' Jumping straight to the first item of the first menu puts the menu on that item
            ' without any key press.
            fr.JumpToMenuItem(f.Menu.MenuItems(0).MenuItems(0))
            Assert.Contains("alpha", Line)
            Assert.Contains("B9D1", Line)
            Press(K.dot6)                       ' Menu_Next
            Assert.Contains("beta", Line)
            Press(K.L)                          ' Menu_ActivateItem
            Assert.Equal({"beta"}, clicked.ToArray())
            Dim sc As New nt.Keyboard.clsDeviceKeys
            sc.device_keys = K.L Or K.D1
            Dim consumed As Boolean
            ' The shortcut check is called on the FormReader directly. It must set consumed to
            ' True and click alpha even though beta was the item last reached, so the chord is
            ' matched without regard to where the menu stands.
            fr.check_MainMenuShortcuts(sc, consumed)
            Assert.True(consumed)
            Assert.Equal({"beta", "alpha"}, clicked.ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASettingsFormIsWorkedByDeviceKeys()
        Watch()
        ' ShowHints is captured so the Finally block can restore both the setting and the saved
        ' Pronto.xml, whichever assertion fails.
        Dim before As Boolean = nt.MessageSettings.settings.ShowHints
        Dim f As New nt.MessageSettings
        f.Show()
        Try
            FocusOn(f.CB_Hints)
            Press(K.R)                          ' CheckBox_Toggle
            ' After one toggle the line must show the state opposite to the start. A start of True
            ' expects the unchecked text; a start of False expects the checked text.
            Assert.Contains(If(before, nt.Strings.CheckboxControl.Brl_unchecked, nt.Strings.CheckboxControl.Brl_checked), Line)
            Press(K.L Or K.dot7 Or K.dot8)      ' cancel button
            ' Cancel must leave the shared setting at its starting value even though the box was
            ' toggled.
            Assert.Equal(before, nt.MessageSettings.settings.ShowHints)
            ' Showing the same form object again relies on the cancel button having only hidden
            ' it.
            f.Show()
            FocusOn(f.CB_Hints)
            ' Checked is set directly rather than toggled, so the expected value does not depend
            ' on the state cancel left behind.
            f.CB_Hints.Checked = Not before
            Press(K.L)                          ' default button (OK)
            Assert.Equal(Not before, nt.MessageSettings.settings.ShowHints)
            Assert.False(f.Visible)
        Finally
            f.Close()
            nt.MessageSettings.settings.ShowHints = before
            ' The restored value is written back to Pronto.xml so that later tests do not inherit
            ' the changed hint setting.
            nt.FormReader.WriteUserData(nt.MessageSettings.settings, "Pronto.xml", "")
        End Try
    End Sub

    <Fact>
    Public Sub MessageBoxesAnswerTheirCallbacks()
        Watch()
        Dim answer As DialogResult = DialogResult.None
        Try
            ' The answer arrives through the callback, not a return value. The assertion after the
            ' key press shows the callback has already run by then.
            nt.StandardDialogs.MsgBox.Show("save?", nt.StandardDialogs.MsgBox.enButtons.YesNo, nt.StandardDialogs.MsgBox.enDefaultBt.BtYes, Sub(r) answer = r)
            Assert.Contains("save?", Line)
            Press(K.L)                          ' default button
            Assert.Equal(DialogResult.Yes, answer)

            Dim typed As String = Nothing
            ' The callback records the typed text on OK and the word cancel otherwise. Its ByRef
            ' third parameter is left untouched.
            nt.StandardDialogs.InputBox.Show("name", "x", False, Sub(r As DialogResult, s As String, ByRef c As Object) typed = If(r = DialogResult.OK, s, "cancel"))
            Press(K.dot1)                       ' braille a
            Press(K.L)
            ' Contains rather than Equal is used, so other text around the typed a does not fail
            ' the test.
            Assert.Contains("a", typed)
        Finally
            ' Only message and input boxes are hidden, so dialogs this test opened do not hold the
            ' line for the next test.
            For Each d As Form In Application.OpenForms.Cast(Of Form).ToList()
                If TypeOf d Is nt.StandardDialogs.MsgBox OrElse TypeOf d Is nt.StandardDialogs.InputBox Then d.Hide()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub AStatusBoxIsAnsweredByDeviceKeys()
        Dim answer As DialogResult = DialogResult.None
        Dim interrupted As Boolean = False
        ' The interrupt action sets interrupted and the query function reports it back, so the box
        ' can see its own cancel. The result callback stores the final DialogResult in answer.
        nt.StandardDialogs.StatusBox.ShowInterruptable("working", "", Nothing, Nothing, Sub() interrupted = True, Function() interrupted, Sub(r) answer = r, 1, 0, 100)
        Pump(400)                               ' the work has started
        Assert.True(VarioLib.VarioUltraInputEx.Input("D4"))  ' its cancel button
        ' Another 600 ms of pumping lets the cancel reach the work and the result callback run
        ' before the checks.
        Pump(600)
        Assert.True(interrupted)
        Assert.Equal(DialogResult.OK, answer)   ' the work reports done once interrupted
    End Sub

    <Fact>
    Public Sub AHintShowsAndGoes()
        Watch()
        Dim f As New Form
        f.Controls.Add(New Button With {.Text = "&go"})
        Dim fr As New nt.FormReader(f, False)
        f.Show()
        Try
            ' The hint is shown over a form with one button, so that once the hint ends the line
            ' falls back to the form's content.
            nt.FormReader.UnobtrusiveMessage.Show("hello", nt.StandardDialogs.MsgBox.enHintType.hint, 0, Nothing, False)
            Assert.True(nt.FormReader.UnobtrusiveMessage.IsActive())
            Assert.Contains("hello", Line)
            Dim ie As New nt.Keyboard.clsDeviceKeys
            ie.device_keys = K.dot1
            Dim consumed As Boolean
            ' A single dot-1 press handed to the hint must end it. The line must then show the
            ' button's text, go.
            nt.FormReader.UnobtrusiveMessage.ProntoKeyInfo(ie, consumed)
            Assert.False(nt.FormReader.UnobtrusiveMessage.IsActive())
            Assert.Contains("go", Line)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ThePcKeyboardWorksMenuAndForm()
        Watch()
        Dim clicked As New List(Of String)
        Dim m As Form = MenuForm(clicked)
        Dim mr As New nt.FormReader(m, False)
        m.Show()
        Dim f As New Form
        Try
            ' This is the same menu as the device-key test, but here Down and Enter from the PC
            ' keyboard must move to beta and run it.
            mr.JumpToMenuItem(m.Menu.MenuItems(0).MenuItems(0))
            PcKey(Keys.Down)
            Assert.Contains("beta", Line)
            PcKey(Keys.Enter)
            Assert.Equal({"beta"}, clicked.ToArray())

            ' TabIndex puts the check box first and OK second. The check box is also given the
            ' initial focus explicitly below.
            Dim cb As New CheckBox With {.Text = "&loud", .TabIndex = 0}
            Dim ok As New Button With {.Text = "OK", .TabIndex = 1}
            f.Controls.AddRange({cb, ok})
            Dim fr As New nt.FormReader(f, False)
            Dim okClicked As Boolean = False
            AddHandler ok.Click, Sub() okClicked = True
            ' OK is made the default button before the form is shown. Enter pressed while the
            ' check box has focus must therefore reach OK through the default button, not through
            ' focus.
            fr.SetDefaultButton(ok)
            f.Show()
            fr.SetInitialFocus(cb)
            ' Space must check the focused check box. Enter then must click the default button
            ' while focus stays on the check box.
            PcKey(Keys.Space)
            Assert.True(cb.Checked)
            PcKey(Keys.Enter)
            Assert.True(okClicked)
        Finally
            m.Close()
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The class mixes shared and instance fields of Integer, String, enum and Boolean types, so
    ''' the round trip below covers each kind.
    ''' </summary>
    Public Class Sample
        Public Shared Volume As Integer = 5
        Public Name As String = "a"
        Public Mode As nt.Config.enUI_Style = nt.Config.enUI_Style.screenreader
        Public Shared Loud As Boolean = False
    End Class

    <Fact>
    Public Sub UserDataComesBackIncludingSharedFields()
        Watch()
        Dim s As New Sample With {.Name = "b", .Mode = nt.Config.enUI_Style.conversational}
        Sample.Volume = 7
        Sample.Loud = True
        ' The written values differ from the class defaults, and the shared ones are zeroed
        ' afterwards. Equal values after reading can therefore only come from the file.
        nt.FormReader.WriteUserData(s, "FormReaderTest.xml", "")
        Sample.Volume = 0
        Sample.Loud = False
        ' Flush runs between the write and the read, and reading after it must still give the
        ' written values.
        nt.clsXMLCfgFile.Flush()
        Dim again As New Sample
        nt.FormReader.ReadUserData(again, "FormReaderTest.xml", "")
        Assert.Equal(7, Sample.Volume)
        Assert.True(Sample.Loud)
        Assert.Equal("b", again.Name)
        Assert.Equal(nt.Config.enUI_Style.conversational, again.Mode)
        ' Removing the Sample section cleans the test file. It must report True, which also shows
        ' that a section named after the class was written.
        Assert.True(nt.FormReader.RemoveUserDataSection("FormReaderTest.xml", "Sample"))
    End Sub

    ''' <summary>
    ''' Only Greeting appears in the localize file written below, so Farewell shows that fields
    ''' absent from the file keep their values.
    ''' </summary>
    Public Class Texts
        Public Greeting As String = "hello"
        Public Farewell As String = "bye"
    End Class

    <Fact>
    Public Sub LocalizedTextsReplaceOnlyWhatTheFileHolds()
        Watch()
        ' The file holds a section named after the class, Texts, containing only a Greeting
        ' element.
        IO.File.WriteAllText(nt.Strings.Pathes.Localize(-1) & "\FormReaderLoc.xml", "<configuration><Texts><Greeting>hallo</Greeting></Texts></configuration>")
        Dim t As New Texts
        nt.FormReader.LocalizeStrings_Shared(t, "FormReaderLoc.xml", "", Nothing)
        Assert.Equal("hallo", t.Greeting)
        Assert.Equal("bye", t.Farewell)
    End Sub
End Class
