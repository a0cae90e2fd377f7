Namespace Tools
''' <summary>
''' FTP accounts, kept in the user file FTP.xml (section Accounts: Count; Account_1..n), and the
''' FTP commands the file manager needs (FtpWebRequest). A Dropbox account keeps its files through
''' the Dropbox client instead.
''' </summary>
Public Class FTP

    Public Class clsAccount
        ''' <summary>
        ''' A new account points at port 21 as user anonymous, with no folder.
        ''' </summary>
        Public Name As String = "", Host As String = "", Port As Integer = 21, User As String = "anonymous", Password As String = "", Folder As String = "", Dropbox As Boolean = False

        ''' <summary>With linked, only a Dropbox account whose folder is reachable counts.</summary>
        Public Function IsDropbox(ByVal linked As Boolean) As Boolean
            ' With linked set, this runs a live listing through IsConnected; the 0 passed there is
            ' only a throwaway ByRef.
            Return Dropbox AndAlso (Not linked OrElse IsConnected(0))
        End Function

        ''' <summary>Tries the account's folder; count is 1 when it answers, else 0.</summary>
        Public Function IsConnected(ByRef count As Integer) As Boolean
            Try
                ' The listing is thrown away; any exception, whatever its cause, counts as not
                ' reachable.
                List(Me, "")
                count = 1
            Catch ex As Exception
                count = 0
            End Try
            Return count > 0
        End Function

        Friend Function Uri(ByVal path As String) As String
            Dim p As String = (Folder.Trim("/"c, "\"c) & "/" & path.Replace("\", "/").Trim("/"c)).Trim("/"c)
            Return "ftp://" & Host & ":" & Port.ToString & "/" & p
        End Function
    End Class

    ''' <summary>One entry of a remote folder.</summary>
    Public Class clsEntry
        Public Name As String, IsFolder As Boolean, Size As Long
    End Class

    ''' <summary>
    ''' The count is its own object so it can be read and written as the Accounts section.
    ''' </summary>
    Private Class clsCount
        Public Count As Integer = 0
    End Class

    ''' <summary>
    ''' This stays Nothing until Accounts first loads the file. After that every caller shares and
    ''' changes this one list.
    ''' </summary>
    Private Shared _accounts As List(Of clsAccount) = Nothing
    Private Const XmlFile As String = "FTP.xml"

    Public Shared Function Accounts() As List(Of clsAccount)
        If _accounts Is Nothing Then
            _accounts = New List(Of clsAccount)
            Dim c As New clsCount
            FormReader.ReadUserData(c, XmlFile, "Accounts")
            For i As Integer = 1 To c.Count
                Dim a As New clsAccount
                FormReader.ReadUserData(a, XmlFile, "Account_" & i.ToString)
                _accounts.Add(a)
            Next
        End If
        Return _accounts
    End Function

    Public Shared Sub SaveAccounts()
        Dim c As New clsCount
        ' Calling Accounts here makes sure _accounts is loaded before the loop indexes it.
        c.Count = Accounts.Count
        FormReader.WriteUserData(c, XmlFile, "Accounts")
        For i As Integer = 1 To c.Count
            FormReader.WriteUserData(_accounts(i - 1), XmlFile, "Account_" & i.ToString)
        Next
    End Sub

    Public Shared Sub AddAccount(ByVal account As clsAccount)
        Accounts.Add(account)
        SaveAccounts()
    End Sub

    Public Shared Sub RemoveAccount(ByVal account As clsAccount)
        ' The highest numbered section is removed before the list shrinks, because saving rewrites
        ' only Count sections. With 3 accounts, removing the second drops Account_3, and then
        ' Account_1 and Account_2 are rewritten.
        FormReader.RemoveUserDataSection(XmlFile, "Account_" & Accounts.Count.ToString)
        _accounts.Remove(account)
        SaveAccounts()
    End Sub

    Private Shared Function Request(ByVal a As clsAccount, ByVal path As String, ByVal method As String) As Net.FtpWebRequest
        Dim r As Net.FtpWebRequest = CType(Net.WebRequest.Create(a.Uri(path)), Net.FtpWebRequest)
        r.Method = method
        r.Credentials = New Net.NetworkCredential(a.User, a.Password)
        ' Passive mode is used, and the connection closes after each request.
        r.UsePassive = True
        r.KeepAlive = False
        Return r
    End Function

    ''' <summary>Folders and files in the account's folder path ("" is the account's top).</summary>
    Public Shared Function List(ByVal a As clsAccount, ByVal path As String) As List(Of clsEntry)
        Dim l As New List(Of clsEntry)
        ' Dropbox accounts go through the Dropbox client and never touch FTP.
        If a.Dropbox Then
            For Each d As Global.Dropbox.Entry In Global.Dropbox.Client.List(a.Folder, path)
                l.Add(New clsEntry With {.Name = d.Name, .IsFolder = d.IsFolder, .Size = d.Size})
            Next
            Return l
        End If
        Using resp As Net.WebResponse = Request(a, path, Net.WebRequestMethods.Ftp.ListDirectoryDetails).GetResponse, rd As New IO.StreamReader(resp.GetResponseStream)
            Do
                Dim line As String = rd.ReadLine
                If line Is Nothing Then Exit Do
                ' Splitting into at most 9 fields keeps a unix name with spaces whole. For
                ' example, "drwxr-xr-x 2 u g 4096 Jan 1 12:00 my docs" gives a folder named "my
                ' docs" of size 4096.
                Dim f() As String = line.Split(New Char() {" "c}, 9, StringSplitOptions.RemoveEmptyEntries)
                Dim e As New clsEntry
                If f.Length = 9 Then ' unix: drwxr-xr-x 2 user group size mon day time name
                    e.IsFolder = f(0).StartsWith("d") : e.Size = CLng(Val(f(4))) : e.Name = f(8)
                ElseIf f.Length >= 4 Then ' dos: date time <DIR>|size name
                    ' The DOS form is split again into 4 fields so the name keeps its spaces. For
                    ' "01-02-20 10:00AM <DIR> old files", Val of "<DIR>" gives size 0.
                    f = line.Split(New Char() {" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
                    e.IsFolder = f(2) = "<DIR>" : e.Size = CLng(Val(f(2))) : e.Name = f(3)
                Else
                    ' Lines with fewer than 4 fields, such as "total 12", are skipped.
                    Continue Do
                End If
                If e.Name <> "." AndAlso e.Name <> ".." Then l.Add(e)
            Loop
        End Using
        Return l
    End Function

    Public Shared Sub Upload(ByVal a As clsAccount, ByVal localFile As String, ByVal path As String)
        If a.Dropbox Then Global.Dropbox.Client.Upload(a.Folder, localFile, path) : Exit Sub
        Dim r As Net.FtpWebRequest = Request(a, path, Net.WebRequestMethods.Ftp.UploadFile)
        ' The request stream must be closed before GetResponse, which completes the upload.
        Using s As IO.Stream = r.GetRequestStream, fs As IO.FileStream = IO.File.OpenRead(localFile)
            fs.CopyTo(s)
        End Using
        r.GetResponse.Close()
    End Sub

    Public Shared Sub Download(ByVal a As clsAccount, ByVal path As String, ByVal localFile As String)
        If a.Dropbox Then Global.Dropbox.Client.Download(a.Folder, path, localFile) : Exit Sub
        ' File.Create makes the local file or overwrites an existing one.
        Using resp As Net.WebResponse = Request(a, path, Net.WebRequestMethods.Ftp.DownloadFile).GetResponse, fs As IO.FileStream = IO.File.Create(localFile)
            resp.GetResponseStream.CopyTo(fs)
        End Using
    End Sub

    ''' <summary>Deletes a file, or a folder with all it holds.</summary>
    Public Shared Sub Delete(ByVal a As clsAccount, ByVal path As String, ByVal isFolder As Boolean)
        If a.Dropbox Then Global.Dropbox.Client.Delete(a.Folder, path) : Exit Sub
        If isFolder Then
            ' Contents are deleted first, depth first, so the folder is empty when RemoveDirectory
            ' is sent.
            For Each e As clsEntry In List(a, path)
                Delete(a, path & "/" & e.Name, e.IsFolder)
            Next
        End If
        Request(a, path, If(isFolder, Net.WebRequestMethods.Ftp.RemoveDirectory, Net.WebRequestMethods.Ftp.DeleteFile)).GetResponse.Close()
    End Sub

    ''' <summary>Gives the file or folder at path the name newName.</summary>
    Public Shared Sub Rename(ByVal a As clsAccount, ByVal path As String, ByVal newName As String)
        If a.Dropbox Then Global.Dropbox.Client.Rename(a.Folder, path, newName) : Exit Sub
        Dim r As Net.FtpWebRequest = Request(a, path, Net.WebRequestMethods.Ftp.Rename)
        ' newName is sent exactly as given, without the folder handling that Uri applies.
        r.RenameTo = newName
        r.GetResponse.Close()
    End Sub

    Public Shared Sub MakeDir(ByVal a As clsAccount, ByVal path As String)
        If a.Dropbox Then Global.Dropbox.Client.MakeDir(a.Folder, path) : Exit Sub
        Request(a, path, Net.WebRequestMethods.Ftp.MakeDirectory).GetResponse.Close()
    End Sub

End Class
End Namespace
