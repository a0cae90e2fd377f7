Namespace Tools
''' <summary>
''' Free space of a storage medium, size of a folder and free RAM.
''' </summary>
Public Class Memory

    ''' <summary>Free bytes on the medium that holds path.</summary>
    Public Shared Function GetFreeDiskSpace(ByVal path As String) As Long
        Return New System.IO.DriveInfo(System.IO.Path.GetFullPath(path)).AvailableFreeSpace
    End Function

    ''' <summary>Bytes of all files in di and, unless TopLevelOnly, in its subfolders.</summary>
    Public Shared Function GetDirSize(ByVal di As System.IO.DirectoryInfo, ByVal TopLevelOnly As Boolean) As Long
        Dim size As Long, files, dirs As Integer
        GetDirSize(di, size, files, dirs, TopLevelOnly)
        Return size
    End Function

    ''' <summary>Counts bytes, files and folders below di (files of di alone with TopLevelOnly).</summary>
    Public Shared Sub GetDirSize(ByVal di As System.IO.DirectoryInfo, ByRef size As Long, ByRef filecnt As Integer, ByRef dircnt As Integer, ByVal TopLevelOnly As Boolean)
        size = 0 : filecnt = 0 : dircnt = 0
        For Each fi As System.IO.FileInfo In di.GetFiles
            size += fi.Length : filecnt += 1
        Next
        If TopLevelOnly Then Exit Sub
        For Each d As System.IO.DirectoryInfo In di.GetDirectories
            Dim s As Long, f, c As Integer
            GetDirSize(d, s, f, c, False)
            size += s : filecnt += f : dircnt += c + 1
        Next
    End Sub

    ''' <summary>Free physical memory in kilobytes.</summary>
    Public Shared Function FreeRamInKb() As Long
        Return CLng(New Microsoft.VisualBasic.Devices.ComputerInfo().AvailablePhysicalMemory \ 1024UL)
    End Function

End Class
End Namespace
