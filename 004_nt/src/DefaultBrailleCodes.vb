''' <summary>
''' Chooses the default braille code of the device language for reading, writing, technical
''' reading and technical writing, and holds the shared settings used by text boxes and profiles.
''' </summary>
Friend Class DefaultBrailleCodes

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' This shared instance is loaded from Pronto.xml when it is created, and the dialog edits this
    ''' one object.
    ''' </summary>
    Friend Shared settings As New DefaultBrailleCodes_Settings
    Friend Class DefaultBrailleCodes_Settings
        Public SetReadingCodeInitiallyForEditing As Boolean = False
        Public G0Warning As Boolean = True
        Public Sub New()
            ' ReadUserData can replace the field defaults above with the values saved in
            ' Pronto.xml.
            FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub
        Public Sub save()
            FormReader.WriteUserData(Me, "Pronto.xml", "")
        End Sub
    End Class

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' Each list is paired with the defaults object it edits. Show and OK both walk this array, so
    ''' every list writes back to its own defaults.
    ''' </summary>
    Private Function Pairs() As KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)()
        Return New KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)() { _
            New KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)(LB_Reading, BrailleCoding.BrailleServices.ReadingDefaultCodes), _
            New KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)(LB_Writing, BrailleCoding.BrailleServices.WritingDefaultCodes), _
            New KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)(LB_TechReading, BrailleCoding.BrailleServices.TechnicalReadingDefaultCodes), _
            New KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults)(LB_TechWriting, BrailleCoding.BrailleServices.TechnicalWritingDefaultCodes)}
    End Function

    ''' <summary>
    ''' Each list offers the codes of the device language (and language-neutral ones) that suit
    ''' its purpose; the current default is selected.
    ''' </summary>
    Friend Overloads Sub Show()
        Dim lang As String = Config.CultureInfo.TwoLetterISOLanguageName
        For Each p As KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults) In Pairs()
            p.Key.Items.Clear()
            For Each code As BrailleCoding.BrailleCodeObject In BrailleCoding.BrailleServices.AllBrailleCodes
                ' A code is offered if it suits this list's purpose and is either language-neutral
                ' or of the device language. For example, with "de" as the device language, a code
                ' for "fr" is left out.
                If code(p.Value.SuitabilityType) AndAlso (code.IsInvariantCulture OrElse code.TwoLetterISOLanguageName = lang) Then p.Key.Items.Add(code)
            Next
            ' If the current default is missing from the list, the first code is selected instead.
            ' An empty list keeps no selection.
            Dim current As BrailleCoding.BrailleCodeObject = p.Value.FindSuitableCode(lang)
            If Not current Is Nothing AndAlso p.Key.Items.Contains(current) Then
                p.Key.SelectedItem = current
            ElseIf p.Key.Items.Count > 0 Then
                p.Key.SelectedIndex = 0
            End If
            ' A list with one code or none is disabled, as it offers no choice.
            p.Key.Enabled = p.Key.Items.Count > 1
        Next
        CB_SetReadingCodeInitiallyForEditing.Checked = settings.SetReadingCodeInitiallyForEditing
        CB_G0Warning.Checked = settings.G0Warning
        MyBase.Show()
        FormReader.SetInitialFocus(LB_Reading)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Add replaces the list's entry of the same language; Backup writes BrailleCodes.xml.
        For Each p As KeyValuePair(Of ListBox, BrailleCoding.BrailleCodeDefaults) In Pairs()
            ' A list without a selection leaves its defaults unchanged.
            If Not p.Key.SelectedItem Is Nothing Then
                p.Value.Add(CType(p.Key.SelectedItem, BrailleCoding.BrailleCodeObject))
                p.Value.Backup()
            End If
        Next
        ' The two check boxes are not part of BrailleCodes.xml. They are stored through
        ' settings.save in Pronto.xml.
        settings.SetReadingCodeInitiallyForEditing = CB_SetReadingCodeInitiallyForEditing.Checked
        settings.G0Warning = CB_G0Warning.Checked
        settings.save()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
