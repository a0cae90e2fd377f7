''' <summary>
''' Unpacks an update archive and computes the CRC32 of its files. Both report their progress in
''' percent, with the caller's cookie, through the shared events.
''' </summary>
Public Class SetupUtils

    Public Shared Event OnUnzipProgress(ByVal percent As Integer, ByVal cookie As String)
    Public Shared Event OnCrcProgress(ByVal percent As Integer, ByVal cookie As String)

    Private Shared crcTable As UInteger()

    ''' <summary>
    ''' Total uncompressed size of all entries, 0 if the archive can't be read.
    ''' </summary>
    Public Shared Function GetUnzippedSize(ByVal zip As String) As ULong
        Dim size As ULong = 0
        Try
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(zip)
                For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                    size += CULng(entry.Length)
                Next
            End Using
        Catch ex As Exception
            Return 0
        End Try
        Return size
    End Function

    ''' <summary>
    ''' Unpacks the whole archive below destFolder, overwriting existing files.
    ''' </summary>
    ''' <returns>False if the archive could not be read or a file not written</returns>
    Public Shared Function Unzip(ByVal zip As String, ByVal destFolder As String, ByVal cookie As String) As Boolean
        Try
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(zip)
                Dim total As Long = 0
                Dim done As Long = 0
                For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                    total += entry.Length
                Next
                For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                    Dim target As String = destFolder & "\" & entry.FullName.Replace("/"c, "\"c)
                    If entry.Name = "" Then
                        ' folder entry
                        IO.Directory.CreateDirectory(target)
                    Else
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                        IO.Compression.ZipFileExtensions.ExtractToFile(entry, target, True)
                        done += entry.Length
                        RaiseEvent OnUnzipProgress(CInt(If(total > 0, done * 100 \ total, 100)), cookie)
                    End If
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CRC32 (as in zip) of the file as upper-case hex without leading zeros.
    ''' </summary>
    Public Shared Function crc(ByVal file As String) As String
        If crcTable Is Nothing Then
            Dim table(255) As UInteger
            For n As UInteger = 0 To 255
                Dim c As UInteger = n
                For k As Integer = 1 To 8
                    c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
                Next
                table(CInt(n)) = c
            Next
            crcTable = table
        End If

        Dim value As UInteger = &HFFFFFFFFUI
        Using fs As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            Dim buf(65535) As Byte
            Dim done As Long = 0
            Dim cnt As Integer = fs.Read(buf, 0, buf.Length)
            While cnt > 0
                For i As Integer = 0 To cnt - 1
                    value = crcTable(CInt((value Xor buf(i)) And &HFFUI)) Xor (value >> 8)
                Next
                done += cnt
                RaiseEvent OnCrcProgress(CInt(done * 100 \ fs.Length), file)
                cnt = fs.Read(buf, 0, buf.Length)
            End While
        End Using
        Return Hex(Not value)
    End Function

End Class
