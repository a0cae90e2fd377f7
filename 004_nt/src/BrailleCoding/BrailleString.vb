Namespace BrailleCoding
    ''' <summary>
    ''' Text together with the culture and code it is written in (print or braille).
    ''' </summary>
    Public Class BrailleString
        ''' <summary>
        ''' Compared by CompareTo and returned by ToString and the CType conversion.
        ''' </summary>
        Public content As String
        Public BrlCuID As BrailleCultureID

        Public Sub New(ByVal content As String, ByVal BrlCuID As BrailleCultureID)
            Me.content = content
            Me.BrlCuID = BrlCuID
        End Sub

        ''' <summary>
        ''' Reads through BrlCuID, so this and Context need a BrlCuID that is not Nothing; the
        ''' constructor does not check it.
        ''' </summary>
        Public ReadOnly Property LCID() As Integer
            Get
                Return BrlCuID.LCID
            End Get
        End Property

        Public ReadOnly Property Context() As enContext
            Get
                Return BrlCuID.Context
            End Get
        End Property

        ''' <summary>
        ''' Gives the copy its own BrailleCultureID, so changing the copy's LCID or Code leaves the
        ''' original unchanged.
        ''' </summary>
        Public Function clone() As BrailleString
            Return New BrailleString(content, BrlCuID.clone)
        End Function

        Public Function CompareTo(ByVal other As BrailleString) As Integer
            ' Orders by the text alone and ignores culture and code. other must not be Nothing.
            Return String.Compare(content, other.content)
        End Function

        Public Overrides Function ToString() As String
            Return content
        End Function

        ''' <summary>
        ''' Lets a BrailleString be used where a String is expected; Nothing becomes Nothing rather
        ''' than failing.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal s As BrailleString) As String
            If s Is Nothing Then Return Nothing
            Return s.content
        End Operator
    End Class
End Namespace
