' Keeps process-wide shared state: version strings, the main menu, codec and utility objects, and
' the log files. init creates only Codec and Util.
Imports System
Imports Microsoft.WindowsCE.Forms

Friend Module Globals
    Friend version_NoteTaker As String = ""
    Friend version_Image As String = ""
    Friend version_Firmware As String = ""

    Friend ProntoMenu As ProntoMainMenu
    Friend Codec As nt.ProntoLib2.Codec
    Friend Util As VarioLib.Utilities
    Friend err_file As clsErrorFile
    Friend syslog_file As clsLogFile


    Friend Sub init()
        Codec = New ProntoLib2.Codec
        Util = New VarioLib.Utilities
    End Sub

End Module
