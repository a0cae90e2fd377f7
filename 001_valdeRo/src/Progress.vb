''' <summary>
''' Shows how a zip job goes: the callback fills the three texts, asked twice a second while shown.
''' </summary>
Public Class Progress

    Public Delegate Sub ProgressCallback(ByRef Zipfile As String, ByRef CurrentFile As String, ByRef Progress As String)
    Private Callback As ProgressCallback

    Private WithEvents FormReader As nt.FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_OK)
    End Sub

    Public Overloads Sub Show(ByVal callback As ProgressCallback)
        Me.Callback = callback
        UpdateTexts()
        Tmr.Enabled = True
        FormReader.SetInitialFocus(BT_OK)
        MyBase.Show()
    End Sub

    ''' <summary>Shows the final texts and stops asking.</summary>
    Public Sub ShowEnd()
        Tmr.Enabled = False
        UpdateTexts()
    End Sub

    Private Sub UpdateTexts()
        If Callback Is Nothing Then Exit Sub
        Dim zipfile As String = "", file As String = "", progress As String = ""
        Callback(zipfile, file, progress)
        L_Zipfile.Text = zipfile : L_File.Text = file : L_Progress.Text = progress
    End Sub

    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tmr.Tick
        UpdateTexts()
    End Sub

    ''' <summary>OK only hides the window; the zip job goes on.</summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Tmr.Enabled = False
        Hide()
    End Sub

End Class
