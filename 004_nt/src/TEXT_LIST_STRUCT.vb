Option Explicit On
Option Strict On


''' <remarks>
''' enthält strukturdaten für var. Stringarrays
''' </remarks>
Structure TEXT_LIST_STRUCT
    ''' <summary>
    ''' The structure has no constructor, so both fields are Nothing until they are assigned.
    ''' </summary>
    Dim ref As String      '"doc", "record", "player", "menulist",...
    Dim text As String     'Property oder Item (Dateiname, Titel oder Menueitem...)

End Structure
