Namespace BrailleCoding
    ''' <summary>
    ''' An object that can be shown or spoken as a BrailleString.
    ''' </summary>
    Public Interface IBrailleString
        ReadOnly Property Content(ByVal forSpeech As Boolean) As BrailleString
        ReadOnly Property IsSystemText() As Boolean
        ReadOnly Property RetainCase() As Boolean
    End Interface
End Namespace
