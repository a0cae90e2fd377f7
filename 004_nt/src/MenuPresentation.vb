''' <summary>
''' Lets the user choose which shortcut groups are shown (braille keyboard, qwert keyboard,
''' display), backed by a shared settings object built once from Pronto.xml. Show copies the
''' settings into the check boxes. OK copies the box states back and writes the whole settings
''' object. Cancel only hides the form, so the settings stay as they were.
''' </summary>
Class MenuPresentation

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

#Region "FormReader"
    Dim WithEvents FormReader As FormReader
    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)

        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Friend Overloads Sub Show()
        MyBase.Show()
        ' The boxes are filled after MyBase.Show on every call, so edits left in a cancelled
        ' session are replaced by the stored values when the form reopens.
        CB_ScBraille.Checked = settings.ShowScBraille
        CB_ScQwert.Checked = settings.ShowScQwert
        CB_ScDisp.Checked = settings.ShowScDisp
        FormReader.SetInitialFocus(CB_ScBraille)
    End Sub
#End Region

    Friend Shared settings As New MenuPresentation_Settings
    Friend Class MenuPresentation_Settings
        Public ShowScDevice As Boolean = True
        ''' <summary>
        ''' Field initializers run before the constructor body, so these device-dependent defaults
        ''' are already set when ReadUserData is called.
        ''' </summary>
        Public ShowScBraille As Boolean = Config.DeviceHasBrailleKeyboard()
        Public ShowScQwert As Boolean = Config.DeviceHasQwertKeyboard()
        Public ShowScDisp As Boolean = False

        Public Sub New()
            FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub
    End Class

    ' Übernehmen und beenden
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        settings.ShowScBraille = CB_ScBraille.Checked
        settings.ShowScQwert = CB_ScQwert.Checked
        settings.ShowScDisp = CB_ScDisp.Checked
        FormReader.WriteUserData(settings, "Pronto.xml", "")
        Hide()
    End Sub

    ' Abbrechen p
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
