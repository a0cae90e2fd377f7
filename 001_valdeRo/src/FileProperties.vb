''' <summary>
''' Dialog for renaming a file and setting its read-only and hidden attributes. init only fills the
''' fields; the caller opens the dialog afterwards with Show. OK checks the trimmed name, then
''' renames the file: over FTP for a virtual item, or by moving the local file and its metadata. It
''' then writes the attributes, hides the dialog and raises done. On an exception the message is
''' shown and the dialog stays open.
''' </summary>
Public Class FileProperties

    Public Event done()

    Private Class FileProperties_Strings
        ''' <summary>
        ''' init fills these placeholders by string replacement, so any replacement text for Info
        ''' must keep _BYTES_ and _DATE_.
        ''' </summary>
        Public Info As String = "_BYTES_ bytes, _DATE_"
        Public MsgInvalidName As String = "invalid name!"
    End Class
    Private str As New FileProperties_Strings

    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' Set by init and read by BT_OK_Click, so init must run before OK.
    ''' </summary>
    Private fp As nt.FormReader.clsFileListBox.clsFileProps

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.LocalizeStrings(str, "FileManager.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' renameOnly shows the name alone; ShowSize shows size and date; a writeprotected file can't
    ''' be renamed. Show() opens the dialog.
    ''' </summary>
    Public Sub init(ByVal fp As nt.FormReader.clsFileListBox.clsFileProps, ByVal FL As nt.FormReader.clsFileListBox, ByVal renameOnly As Boolean, ByVal ShowSize As Boolean, ByVal writeprotected As Boolean)
        Me.fp = fp
        TB_Name.Text = fp.name
        TB_Name.ReadOnly = writeprotected OrElse fp.isZipItem
        L_Info.Text = ""
        If ShowSize AndAlso fp.fi IsNot Nothing Then L_Info.Text = str.Info.Replace("_BYTES_", fp.fi.Length.ToString).Replace("_DATE_", fp.fi.LastWriteTime.ToString)
        ' A virtual item has no date, giving text like "1200 bytes, ". This line runs second, so
        ' it wins when both conditions hold.
        If ShowSize AndAlso fp.isVirtualItem Then L_Info.Text = str.Info.Replace("_BYTES_", fp.vi.Size.ToString).Replace("_DATE_", "")
        CB_ReadOnly.Checked = (fp.Attributes And IO.FileAttributes.ReadOnly) <> 0
        CB_Hidden.Checked = (fp.Attributes And IO.FileAttributes.Hidden) <> 0
        L_Info.Visible = Not renameOnly
        ' The checkboxes appear only for a local file in full mode. That visibility also decides
        ' whether OK writes attributes.
        CB_ReadOnly.Visible = Not renameOnly AndAlso fp.fi IsNot Nothing
        CB_Hidden.Visible = CB_ReadOnly.Visible
        FormReader.SetInitialFocus(TB_Name)
    End Sub

    ''' <summary>A local file keeps its metadata (cursor, bookmarks) under the new name.</summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim name As String = TB_Name.Text.Trim
        Try
            If name <> fp.name Then
                If name = "" OrElse name.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 OrElse name.IndexOf("\"c) >= 0 Then
                    nt.StandardDialogs.MsgBox.ShowMessage(str.MsgInvalidName, nt.StandardDialogs.MsgBox.enMessageType.error)
                    TB_Name.Focus()
                    Exit Sub
                End If
                If fp.isVirtualItem Then
                    ' The path goes to Rename as it stands; no trailing slash is trimmed here.
                    nt.Tools.FTP.Rename(fp.vi.account, fp.vi.Path, name)
                Else
                    ' The source path is saved before MoveTo, because MoveTo repoints fp.fi to the
                    ' target and the metadata move needs the old path.
                    Dim source As String = fp.fi.FullName, target As String = IO.Path.Combine(fp.fi.DirectoryName, name)
                    ' FileInfo.MoveTo updates fp.fi to the new path, so the attribute step below
                    ' acts on the renamed file.
                    fp.fi.MoveTo(target)
                    ' Runs only after the move succeeded. If MoveTo throws, the metadata keeps its
                    ' old name.
                    nt.Tools.FileMetaData.MoveFile(source, target)
                End If
            End If
            If CB_ReadOnly.Visible Then
                ' Only ReadOnly and Hidden are cleared before the checked ones are set again, so
                ' Archive or other bits survive.
                Dim a As IO.FileAttributes = fp.fi.Attributes And Not (IO.FileAttributes.ReadOnly Or IO.FileAttributes.Hidden)
                If CB_ReadOnly.Checked Then a = a Or IO.FileAttributes.ReadOnly
                If CB_Hidden.Checked Then a = a Or IO.FileAttributes.Hidden
                fp.fi.Attributes = a
            End If
        Catch ex As Exception
            ' The dialog stays open for another try. A rename done before a failing attribute
            ' write is not undone.
            nt.StandardDialogs.MsgBox.ShowMessage(ex.Message, nt.StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End Try
        Hide()
        RaiseEvent done()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done()
    End Sub

End Class
