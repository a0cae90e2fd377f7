''' <summary>
''' Dialog for renaming a folder and setting its read-only and hidden attributes. Show loads a
''' file-list entry into the fields and keeps it in fp. OK checks the trimmed name, then renames the
''' folder: over FTP for a virtual item, or by moving the local directory. It then writes the
''' attributes, hides the dialog and raises done. Any exception shows its message and leaves the
''' dialog open. Show must run before OK, because BT_OK_Click reads fp.
''' </summary>
Public Class DirProperties

    Public Event done()

    Private Class DirProperties_Strings
        ''' <summary>
        ''' Show fills these placeholders by plain string replacement, so any replacement text for
        ''' Info must keep _FILES_, _DIRS_ and _BYTES_ or the counts won't appear.
        ''' </summary>
        Public Info As String = "_FILES_ files, _DIRS_ folders, _BYTES_ bytes"
        Public MsgInvalidName As String = "invalid name!"
    End Class
    Private str As New DirProperties_Strings

    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' The entry being edited. Show sets it and BT_OK_Click reads it; a local rename replaces its
    ''' di with the moved folder.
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
    ''' renameOnly shows the name alone; ShowSize counts what a local folder holds; a writeprotected
    ''' folder can't be renamed.
    ''' </summary>
    Public Overloads Sub Show(ByVal fp As nt.FormReader.clsFileListBox.clsFileProps, ByVal FL As nt.FormReader.clsFileListBox, ByVal renameOnly As Boolean, ByVal ShowSize As Boolean, ByVal writeprotected As Boolean)
        Me.fp = fp
        TB_Name.Text = fp.name
        ' When the box is read-only the name can't be edited, so OK normally finds it unchanged
        ' and only touches the attributes.
        TB_Name.ReadOnly = writeprotected OrElse fp.isZipItem
        L_Info.Text = ""
        If ShowSize AndAlso fp.di IsNot Nothing Then
            Dim size As Long, files, dirs As Integer
            ' GetDirSize returns size, files and dirs through its ByRef arguments; 3 files, 1
            ' folder and 2048 bytes give "3 files, 1 folders, 2048 bytes".
            nt.Tools.Memory.GetDirSize(fp.di, size, files, dirs, False)
            L_Info.Text = str.Info.Replace("_FILES_", files.ToString).Replace("_DIRS_", dirs.ToString).Replace("_BYTES_", size.ToString)
        End If
        ' Each flag is tested with a bit mask: Attributes = Directory Or ReadOnly checks read-only
        ' and leaves hidden unchecked.
        CB_ReadOnly.Checked = (fp.Attributes And IO.FileAttributes.ReadOnly) <> 0
        CB_Hidden.Checked = (fp.Attributes And IO.FileAttributes.Hidden) <> 0
        L_Info.Visible = Not renameOnly
        ' The checkboxes appear only for a folder with a DirectoryInfo and not in rename-only
        ' mode. OK uses CB_ReadOnly.Visible to decide whether to write attributes, so this line
        ' also decides that.
        CB_ReadOnly.Visible = Not renameOnly AndAlso fp.di IsNot Nothing
        CB_Hidden.Visible = CB_ReadOnly.Visible
        FormReader.SetInitialFocus(TB_Name)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim name As String = TB_Name.Text.Trim
        Try
            If name <> fp.name Then
                ' Rejects an empty name, any character from GetInvalidFileNameChars and a
                ' backslash. The dialog stays open with focus on the name.
                If name = "" OrElse name.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 OrElse name.IndexOf("\"c) >= 0 Then
                    nt.StandardDialogs.MsgBox.ShowMessage(str.MsgInvalidName, nt.StandardDialogs.MsgBox.enMessageType.error)
                    TB_Name.Focus()
                    Exit Sub
                End If
                If fp.isVirtualItem Then
                    ' A trailing slash is cut from the folder path first, so "/pub/docs/" is
                    ' renamed as "/pub/docs".
                    nt.Tools.FTP.Rename(fp.vi.account, fp.vi.Path.TrimEnd("/"c), name)
                Else
                    ' The new path sits beside the old folder: "C:\a\old" renamed to "new" gives
                    ' "C:\a\new".
                    Dim target As String = IO.Path.Combine(fp.di.Parent.FullName, name)
                    IO.Directory.Move(fp.di.FullName, target)
                    ' The old DirectoryInfo still points at the path that was moved away. The
                    ' attribute step below uses fp.di, so it needs the new object.
                    fp.di = New IO.DirectoryInfo(target)
                End If
            End If
            If CB_ReadOnly.Visible Then
                ' Clears only ReadOnly and Hidden and keeps the other bits. For example, Directory
                ' Or Hidden with only read-only checked becomes Directory Or ReadOnly.
                Dim a As IO.FileAttributes = fp.di.Attributes And Not (IO.FileAttributes.ReadOnly Or IO.FileAttributes.Hidden)
                If CB_ReadOnly.Checked Then a = a Or IO.FileAttributes.ReadOnly
                If CB_Hidden.Checked Then a = a Or IO.FileAttributes.Hidden
                fp.di.Attributes = a
            End If
        Catch ex As Exception
            ' Exit Sub keeps the dialog shown and done unraised. A rename that already succeeded
            ' stays done.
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
