' Keeps per-file editing state (cursor, a bookmark and free text) for file paths in a shared
' in-memory list and stores it in FileMetaData.xml through FormReader. The list is loaded once, on
' the first call that needs it, from numbered sections File_0, File_1 and so on. Lookups compare a
' normalized form of the path, so case, surrounding spaces and leading backslashes do not matter.
' Every change arms a short timer instead of writing at once, and the timer's tick writes the
' whole list back, so several changes made before the tick are saved in one pass.
Namespace Tools
Public Class FileMetaData

    ' Note that more parameters may be stored in prefs_pronto.ini (there: use FormReader.ReadUserData, .WriteUserData, .RemoveUserDataSection)

    Public Class clsObjData
        Public ReadOnly Fullname As String = ""  ' Path and Filename
        Public cursor As Integer = 0
        Public bookmark1 As Integer = 0
        Public aux As String = ""
        ''' <summary>
        ''' Set only by the constructor from the lowercased, trimmed path with leading backslashes
        ''' removed; for example "\Docs\A.txt" and " docs\a.txt " both give "docs\a.txt", and
        ''' findIndex treats them as the same file.
        ''' </summary>
        Friend hashname As String
        Public Sub New(ByVal fullname As String)
            Me.Fullname = fullname
            Me.hashname = createHashName(fullname)
        End Sub

        Friend Shared Function createHashName(ByVal fullname As String) As String
            Return fullname.ToLower.Trim.TrimStart("\".ToCharArray)
        End Function

        ''' <summary>
        ''' Copies cursor, bookmark1 and aux under a new path; the constructor recomputes hashname,
        ''' so the copy is found under the new name.
        ''' </summary>
        Friend Function clone(Optional ByVal newName As String = Nothing) As clsObjData
            If (newName Is Nothing) Then newName = Me.Fullname
            Dim cl As New clsObjData(newName)
            cl.cursor = Me.cursor
            cl.bookmark1 = Me.bookmark1
            cl.aux = Me.aux
            Return cl
        End Function
    End Class

    ''' <summary>
    ''' Declares a writable Fullname that hides the read-only base field; init reads stored sections
    ''' into this type and takes the path from this field, while the base field stays empty.
    ''' </summary>
    Private Class clsObjDataIntern : Inherits clsObjData
        Public Fullname As String
        Public Sub New()
            MyBase.New("")
        End Sub
    End Class

    ''' <summary>
    ''' List position decides the section number each record is written under, so removing an entry
    ''' renumbers all records after it on the next save.
    ''' </summary>
    Private Shared Data As New List(Of clsObjData)
    Private Shared metafile As String = "FileMetaData.xml"


#Region "PublicInterface"

    ''' <summary>
    ''' Replaces the record with the same normalized path, or appends one; the passed object itself
    ''' is stored, not a copy.
    ''' </summary>
    Public Shared Sub SetData(ByVal dataObj As clsObjData)

        init()

        Dim i As Integer = findIndex(dataObj.Fullname)
        If (i >= 0) Then
            Data(i) = dataObj
        Else
            Data.Add(dataObj)
        End If

        save_async()

    End Sub

    ''' <summary>
    ''' Returns the stored instance, so changing its fields changes the list, but nothing is written
    ''' until a later call arms the save timer.
    ''' </summary>
    Public Shared Function GetData(ByVal fullName As String) As clsObjData

        init()

        Dim i As Integer = findIndex(fullName)
        If (i >= 0) Then
            Return Data(i)
        Else
            Return Nothing
        End If

    End Function


    Public Shared Sub CopyFile(ByVal srcPath As String, ByVal dstPath As String)

        ' Any record already under the destination is dropped first so that two records never
        ' share a normalized path; this happens even when the source has no record.
        DeleteFile(dstPath)

        Dim i As Integer = findIndex(srcPath)
        If (i < 0) Then Exit Sub

        Dim newData As clsObjData = Data(i).clone(dstPath)
        Data.Add(newData)

        save_async()

    End Sub


    ''' <summary>
    ''' Unlike CopyFile, the clone replaces the source entry at the same list position, so the
    ''' source path no longer has a record.
    ''' </summary>
    Public Shared Sub MoveFile(ByVal srcPath As String, ByVal dstPath As String)

        DeleteFile(dstPath)

        Dim i As Integer = findIndex(srcPath)
        If (i < 0) Then Exit Sub

        Dim newData As clsObjData = Data(i).clone(dstPath)
        Data(i) = newData

        save_async()

    End Sub


    Public Shared Sub DeleteFile(ByVal Path As String)

        init()

        Dim i As Integer = findIndex(Path)
        If (i < 0) Then Exit Sub

        Data.RemoveAt(i)

        save_async()

    End Sub

    ''' <summary>
    ''' Counts records whose file no longer exists; with delete set to False it only counts. The
    ''' loop runs backwards so that RemoveAt does not shift records that are still to be checked.
    ''' </summary>
    Public Shared Sub Cleanup(ByVal delete As Boolean, ByRef cnt As Integer)

        init()

        cnt = 0
        For i As Integer = Data.Count - 1 To 0 Step -1
            If (Not IO.File.Exists(Data(i).Fullname)) Then
                cnt += 1
                If (delete) Then
                    Data.RemoveAt(i)
                End If
            End If
        Next
        If (cnt > 0 And delete) Then
            save_async()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the stored file, clearing attributes such as read-only first, ignores any failure,
    ''' and empties the list; init's flag stays set, so the file is not read again afterwards.
    ''' </summary>
    Public Shared Sub CleanupAll()

        Dim path As String = Strings.Pathes.User & "\" & metafile
        If (IO.File.Exists(path)) Then
            Try
                Dim fi As New System.IO.FileInfo(path)
                fi.Attributes = IO.FileAttributes.Normal
                fi.Delete()
            Catch ex As Exception
            End Try
        End If
        Data.Clear()

    End Sub

#End Region

#Region "ReadInit"

    Private Shared Sub init()

        ' Static keeps the flag across calls, so sections are read only on the first call.
        Static isInitialized As Boolean = False
        If (isInitialized) Then Exit Sub

        Dim i As Integer = 0
        While True
            Dim fileDataIntern As New clsObjDataIntern
            FormReader.ReadUserData(fileDataIntern, metafile, sectionName(i))
            ' Loading stops at the first section with an empty path, so records after a gap in the
            ' numbering are not loaded.
            If (fileDataIntern.Fullname = "") Then Exit While
            ' The name is passed explicitly because clone, declared in the base class, would read
            ' the base Fullname, which is empty for this object.
            Dim fileData As clsObjData = fileDataIntern.clone(fileDataIntern.Fullname)
            Data.Add(fileData)
            fileDataIntern = Nothing
            i += 1
        End While

        isInitialized = True

    End Sub

#End Region


    Private Shared Function findIndex(ByVal fullname As String) As Integer

        Dim hashname As String = clsObjData.createHashName(fullname)

        For i As Integer = 0 To Data.Count - 1
            If (Data(i).hashname = hashname) Then
                Return i
            End If
        Next

        Return -1

    End Function


#Region "SaveAsync"

    Private Shared WithEvents SaveTimer As New Timer

    Private Shared Sub save_async()

        SaveTimer.Interval = 20
        SaveTimer.Enabled = True

    End Sub

    Private Shared Sub SaveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveTimer.Tick

        save_sync()

    End Sub

    Private Shared Sub save_sync()

        ' Disabling the timer first makes each arming of save_async lead to a single write.
        SaveTimer.Enabled = False

        For i As Integer = 0 To Data.Count - 1
            FormReader.WriteUserData(Data(i), metafile, sectionName(i))
        Next i
        ' Removes sections left over from a longer list, from Count upward, until one cannot be
        ' removed; for example, after a list shrinks from 5 records to 3, File_0 to File_2 are
        ' written, File_3 and File_4 are removed, and the loop stops at File_5.
        Dim i2 As Integer = Data.Count
        While True
            If (Not FormReader.RemoveUserDataSection(metafile, sectionName(i2))) Then
                Exit While
            End If
            i2 += 1
        End While

    End Sub

#End Region

    Private Shared Function sectionName(ByVal i As Integer) As String

        Return "File_" & i.ToString

    End Function

End Class
End Namespace
