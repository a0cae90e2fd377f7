Imports System.Xml

Namespace BrailleCoding
    Public Class Helpers
        ''' <summary>
        ''' Reads the Language attribute (an LCID such as "1033") of a name element in a translator
        ''' description. The culture is the neutral one (9 for 1033), so that names compare with
        ''' BrailleServices.NeutralSystemLCID. Without the attribute the name is invariant (127).
        ''' </summary>
        Public Shared Function getLanguageAttribute(ByVal n As XmlNode) As BrailleCultureID
            Dim lcid As Integer = CultureTools.InvariantCulture
            If Not n.Attributes Is Nothing AndAlso Not n.Attributes("Language") Is Nothing Then lcid = CInt(n.Attributes("Language").Value)
            Return New BrailleCultureID(CultureTools.NeutralCulture(lcid), enBrailleCodes.unicode)
        End Function
    End Class
End Namespace
