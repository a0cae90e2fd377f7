Namespace BrailleCoding
    ''' <summary>
    ''' A culture (LCID) together with the braille code written in it. The code unicode stands for
    ''' print text (computer braille); every other code is braille. Two IDs are equal when LCID and
    ''' code are equal.
    ''' </summary>
    Public Class BrailleCultureID
        Public LCID As Integer
        Public Code As enBrailleCodes

        Public Sub New(ByVal LCID As Integer, ByVal code As enBrailleCodes)
            Me.LCID = LCID
            Me.Code = code
        End Sub

        Public Function Context() As enContext
            If Code = enBrailleCodes.unicode Then Return enContext.print
            Return enContext.braille
        End Function

        Public Function PrintVersion() As BrailleCultureID
            Return New BrailleCultureID(LCID, enBrailleCodes.unicode)
        End Function

        Public Function clone() As BrailleCultureID
            Return New BrailleCultureID(LCID, Code)
        End Function

        Public ReadOnly Property TwoLetterISOLanguageName() As String
            Get
                Return CultureTools.cs_getCI(LCID).TwoLetterISOLanguageName
            End Get
        End Property

        ''' <summary>
        ''' The name of the language, not of the region: 1033 gives "English".
        ''' </summary>
        Public ReadOnly Property MajorLanguageName() As String
            Get
                Dim ci As Globalization.CultureInfo = CultureTools.cs_getCI(LCID)
                If Not ci.IsNeutralCulture AndAlso ci.LCID <> CultureTools.InvariantCulture Then ci = ci.Parent
                Return ci.DisplayName
            End Get
        End Property

        Public ReadOnly Property IsInvariantCulture() As Boolean
            Get
                Return LCID = CultureTools.InvariantCulture
            End Get
        End Property

        Public Shared Operator =(ByVal id1 As BrailleCultureID, ByVal id2 As BrailleCultureID) As Boolean
            If id1 Is Nothing OrElse id2 Is Nothing Then Return id1 Is id2
            Return id1.LCID = id2.LCID AndAlso id1.Code = id2.Code
        End Operator
        Public Shared Operator <>(ByVal id1 As BrailleCultureID, ByVal id2 As BrailleCultureID) As Boolean
            Return Not (id1 = id2)
        End Operator
    End Class
End Namespace
