Namespace BrailleCoding
    ''' <summary>
    ''' Settings for reading and writing braille files (BRF). A new object starts as a copy of
    ''' BrailleServices.DefaultBRFparameters; BrailleServices.BRFdefaults overrides setToDefaults
    ''' with the built-in values and the saved ones.
    ''' </summary>
    Public Class BRFparameters
        Public formatOnSave As Boolean
        Public stripFormatOnOpen As Boolean
        Public stripPageNumbers As Boolean
        Public stripPageBreaks As Boolean
        Public usesUpperCaseCodes As Boolean
        Public usesUpperExtCodes As Boolean
        Public includePageBreaks As Boolean
        Public includePageNumbers As Boolean
        Public minSpacesBeforePageNumber As Integer
        Public lineWidth As Integer
        Public pageLength As Integer

        Public Sub New()
            setToDefaults()
        End Sub

        Public Overridable Sub setToDefaults()
            Dim d As BRFparameters = BrailleServices.DefaultBRFparameters
            For Each f As Reflection.FieldInfo In GetType(BRFparameters).GetFields()
                f.SetValue(Me, f.GetValue(d))
            Next
        End Sub
    End Class
End Namespace
