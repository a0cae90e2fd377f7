''' <summary>
''' Whether the accelerators (the underlined letters of controls and menu items) are shown on the
''' braille line and spoken.
''' </summary>
Friend Class Accelerators

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Runs after InitializeComponent, so the controls exist when they are localized and the
    ''' buttons are assigned.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' One shared settings object. Its constructor reads Pronto.xml, and the True initializers stay
    ''' unless ReadUserData sets other values.
    ''' </summary>
    Friend Shared settings As New Accelerators_Settings
    Friend Class Accelerators_Settings
        Public ShowAcceleratorsInBraille As Boolean = True
        Public SpeakAccelerators As Boolean = True
        Public Sub New()
            FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub
    End Class

    Friend Overloads Sub Show()
        CB_ShowInBraille.Checked = settings.ShowAcceleratorsInBraille
        CB_Speak.Checked = settings.SpeakAccelerators
        MyBase.Show()
        ' The initial focus is set after the window is shown.
        FormReader.SetInitialFocus(CB_ShowInBraille)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' OK copies the checkboxes into the shared settings and writes them to the same file and
        ' section the constructor reads. Cancel changes nothing.
        settings.ShowAcceleratorsInBraille = CB_ShowInBraille.Checked
        settings.SpeakAccelerators = CB_Speak.Checked
        FormReader.WriteUserData(settings, "Pronto.xml", "")
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
