Namespace Tools
    ''' <summary>Access to the system clipboard.</summary>
    Public Class Clipboard
        Public Enum ClipboardFormats
            CF_UNICODETEXT = 13
        End Enum

        ''' <summary>The clipboard text, "" when it holds none.</summary>
        Public Shared Function GetData(ByVal format As ClipboardFormats) As String
            Dim t As String = System.Windows.Forms.Clipboard.GetText(TextDataFormat.UnicodeText)
            If t Is Nothing Then Return ""
            Return t
        End Function

        ''' <summary>
        ''' The clipboard text for braille output. Unicode braille patterns in it stand for their
        ''' own dots. The clipboard keeps no braille code with the text, so code stays as given.
        ''' </summary>
        Public Shared Function GetBraille(ByRef code As BrailleCoding.BrailleCodeObject) As String
            Return GetData(ClipboardFormats.CF_UNICODETEXT)
        End Function
    End Class
End Namespace
