''' <summary>
''' The About box: the versions that Loader.GetVersions gathered at start into VersionInfo.txt.
''' </summary>
Friend Class Versions

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_OK)
    End Sub

    Friend Overloads Sub Show()
        ' Same relative name and encoding as Loader.GetVersions writes.
        If IO.File.Exists("VersionInfo.txt") Then
            TB_Versions.Text = IO.File.ReadAllText("VersionInfo.txt", System.Text.Encoding.Default)
        Else
            TB_Versions.Text = "Notetaker.exe " & Globals.version_NoteTaker
        End If
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Versions)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
    End Sub
End Class
