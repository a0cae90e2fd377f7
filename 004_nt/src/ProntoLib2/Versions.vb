' GetFileVersion returns "not available" for every file name, whether or not the file exists.
Option Strict
Option Explicit On


Namespace ProntoLib2
Public Class Versions

    Public Function GetFileVersion(ByVal FileName As String) As String
        Return "not available"
    End Function
End Class
End Namespace
