Namespace OSUI
    ''' <summary>The window of the main menu that shows the messages of the operating system.</summary>
    Friend Class OSMsgWnd
        Inherits Form
    End Class
End Namespace

''' <summary>Texts of the certificate questions (CertificateMsg.Show).</summary>
Public Class OSUI_Strings
    Public error_internet_sec_cert_cn_invalid As String = "The name on the security certificate does not match the site. Continue?"
    Public error_internet_sec_cert_date_invalid As String = "The security certificate has expired or is not yet valid. Continue?"
    Public error_internet_invalid_ca As String = "The security certificate was issued by an unknown authority. Continue?"
    Public error_internet_sec_cert_errors As String = "The security certificate has errors. Continue?"
    Public error_internet_sec_cert_rev_failed As String = "The revocation of the security certificate could not be checked. Continue?"
End Class
