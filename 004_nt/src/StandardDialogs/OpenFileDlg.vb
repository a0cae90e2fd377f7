Namespace StandardDialogs
''' <summary>
''' Picks a file in a folder: the list shows Directory through FileFilter and steps into folders;
''' the second button (or Enter on a file) takes the selected file, the first one cancels.
''' </summary>
Public Class OpenFileDlg

    Public Enum enShownButtons
        [Default]
    End Enum

    Public Enum enButton
        Shown1
        Shown2
    End Enum

    Public Event done(ByVal result As enButton, ByVal fullname As String)

    Private WithEvents FormReader As FormReader
    Private WithEvents FL As FormReader.clsFileListBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_Shown2)
        FormReader.SetCancelButton(BT_Shown1)
        FL = FormReader.InitFileListBox(FileList)
    End Sub

    Public WriteOnly Property Directory() As String
        Set(ByVal value As String)
            FL.actualpath = value
        End Set
    End Property

    Public ReadOnly Property FileFilter() As FormReader.clsFileListBox.FilterSettings
        Get
            Return FL.FileFilter
        End Get
    End Property

    ''' <summary>Makes defaultButton the default one and, unless text is "", gives it that text.</summary>
    Public Sub SetShownButtons(ByVal shown As enShownButtons, ByVal defaultButton As enButton, ByVal text As String)
        Dim bt As Button = If(defaultButton = enButton.Shown1, BT_Shown1, BT_Shown2)
        If text <> "" Then bt.Text = text
        FormReader.SetDefaultButton(bt)
    End Sub

    Public Sub RefreshFileList(ByVal reread As Boolean)
        FL.refresh(reread, True)
    End Sub

    Public Overloads Sub Show()
        FormReader.SetInitialFocus(FileList)
        MyBase.Show()
    End Sub

    Private Sub BT_Shown1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Shown1.Click
        Hide()
        RaiseEvent done(enButton.Shown1, "")
    End Sub

    ''' <summary>A selected folder is entered; a selected file is taken.</summary>
    Private Sub BT_Shown2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Shown2.Click
        Dim fp As FormReader.clsFileListBox.clsFileProps = FL.SelectedItem
        If fp Is Nothing Then Exit Sub
        If fp.fi Is Nothing Then
            FL.step_in()
        Else
            Hide()
            RaiseEvent done(enButton.Shown2, fp.fi.FullName)
        End If
    End Sub

    Private Sub FL_File_Activated(ByVal fp As FormReader.clsFileListBox.clsFileProps, ByRef consumed As Boolean) Handles FL.File_Activated
        consumed = True
        BT_Shown2_Click(Nothing, Nothing)
    End Sub

End Class
End Namespace
