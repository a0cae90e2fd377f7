' Toggles whether passwords are shown, using a shared settings object built once from Pronto.xml.
' Show puts the stored flag into the check box before the form appears. OK stores the box state
' and saves it through SaveSettings, while Cancel hides the form without saving.
Imports nt.StandardDialogs

Class Password

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Friend Shared Settings As New PasswordSettings

    Friend Class PasswordSettings
        Public ShowPassword As Boolean = False

        Public Sub New()
            FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub

        ''' <summary>
        ''' Called from BT_OK_Click after ShowPassword has been updated from the check box.
        ''' </summary>
        Friend Sub SaveSettings()
            FormReader.WriteUserData(Me, "Pronto.xml", "")
        End Sub
    End Class

#Region "FormReader"
    Dim WithEvents FormReader As FormReader
    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub
    Overloads Sub Show()
        CB_ShowPW.Checked = Settings.ShowPassword
        FormReader.SetInitialFocus(CB_ShowPW)
        MyBase.Show()
    End Sub
#End Region

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Settings.ShowPassword = CB_ShowPW.Checked
        Settings.SaveSettings()
        Hide()
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
