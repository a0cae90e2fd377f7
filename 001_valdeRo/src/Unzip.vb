''' <summary>
''' Dialog that asks where to unpack a zip file. Show stores the archive path and offers its folder
''' as the destination. OK raises done with the archive, OK and the trimmed destination. Cancel
''' raises done with an empty destination. The archive path comes back with either result, so the
''' handler knows which file was meant.
''' </summary>
Public Class Unzip

    Public Event done(ByVal Zipfile As String, ByVal result As DialogResult, ByVal fullname As String)

    Private WithEvents FormReader As nt.FormReader
    Private Zipfile As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>Offers the zip file's own folder as the destination.</summary>
    Public Overloads Sub Show(ByVal Zipfile As String)
        Me.Zipfile = Zipfile
        L_Zipfile.Text = IO.Path.GetFileName(Zipfile)
        ' For "\Disk\a.zip" the destination offered is "\Disk".
        TB_Dest.Text = IO.Path.GetDirectoryName(Zipfile)
        FormReader.SetInitialFocus(TB_Dest)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        RaiseEvent done(Zipfile, DialogResult.OK, TB_Dest.Text.Trim)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(Zipfile, DialogResult.Cancel, "")
    End Sub

End Class
