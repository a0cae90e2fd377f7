Imports System.Runtime.InteropServices
Imports System.Text

Namespace OSUI
'##########################################################################################
Public Class CEMsgQueue
    Private Q As IntPtr

    Public Const MAX_MSG_LEN As Integer = 5000

    '########################################
    ' Create Message Queue
    Public Function Create(ByVal name As String, ByVal maxMsgLen As Integer) As Boolean
        ' A non-zero handle means a queue is already open from an earlier Create, so a second call
        ' fails instead of overwriting the handle it would then be unable to close.
        If Q.ToInt32 <> 0 Then Return False ' Only one can be active

        ' The options are filled field by field and passed ByRef, so the native call reads this
        ' structure in place; bReadAccess = 0 opens the queue for writing only.
        Dim nonread As Win32Api.MsgQueueOptions
        nonread.bReadAccess = 0
        ' Zero for the message count is passed together with a per-message size cap taken from the
        ' caller.
        nonread.dwMaxMessages = 0
        nonread.cbMaxMessage = maxMsgLen
        ' 20 is the byte size of the five sequential Integer fields of MsgQueueOptions.
        nonread.dwSize = 20
        ' 3 is the bitwise OR of the &H1 and &H2 flag constants declared in Win32Api.
        nonread.dwFlags = 3
        Q = Win32Api.CreateMsgQueue(name, nonread)
        Return Q.ToInt32 <> 0
    End Function

    '########################################
    ' Send Message
    Public Function Send(ByVal msg As String) As Boolean
        ' Without a queue from a successful Create there is nothing to write to, so the message is
        ' dropped and False is returned.
        If Q.ToInt32 = 0 Then Return False

        ' The text is sent as UTF-16, two bytes per character, so "ok" becomes 4 bytes and
        ' "cancel" 12.
        Dim b2() As Byte = Encoding.Unicode.GetBytes(msg.ToCharArray())
        ' The write waits up to 2000 ms for room in the queue and passes no flags.
        Return Win32Api.WriteMsgQueue(Q, b2, b2.Length, 2000, 0)
    End Function

    '########################################
    ' Close Message Queue
    Public Sub Close()
        If Q.ToInt32 = 0 Then Exit Sub
        Win32Api.CloseMsgQueue(Q)
        ' Resetting the handle lets this instance call Create again.
        Q = IntPtr.Zero
    End Sub

    Private Class Win32Api

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure MsgQueueOptions
            Public dwSize As Integer
            Public dwFlags As Integer
            Public dwMaxMessages As Integer
            Public cbMaxMessage As Integer
            Public bReadAccess As Integer
        End Structure

        Public Const MSGQUEUE_MSGALERT As Integer = &H1
        Public Const MSGQUEUE_NOPRECOMMIT As Integer = &H1
        Public Const MSGQUEUE_ALLOW_BROKEN As Integer = &H2

        Declare Function CloseMsgQueue Lib "coredll.dll" ( _
            ByVal hMsgQ As IntPtr _
        ) As Boolean

        Declare Function CreateMsgQueue Lib "coredll.dll" ( _
            ByVal lpszName As String, _
            ByRef lpOptions As MsgQueueOptions _
        ) As IntPtr

        Declare Function WriteMsgQueue Lib "coredll.dll" ( _
            ByVal hMsgQ As IntPtr, _
            ByVal lpBuffer() As Byte, _
            ByVal cbDataSize As Int32, _
            ByVal dwTimeout As Int32, _
            ByVal dwFlags As Int32 _
        ) As Boolean

    End Class
End Class

Public Class CertificateMsg
    Public Shared IgnoreCertErrors As Boolean = False
    Private QName As String

    Public Sub Show(ByVal certMsgData As String, ByRef strings As OSUI_Strings)
        ' The data must split into exactly three parts on ':' and ','; for example
        ' "X:Name,ERROR_INTERNET_INVALID_CA" yields the queue name in part 1 and the error code in
        ' part 2, and any other part count returns without a reply.
        Dim work() As String = certMsgData.Split(New Char() {":"c, ","c})
        If work.Length <> 3 Then Exit Sub
        QName = work(1)
        ' When errors are ignored, no dialog is shown and "ok" is sent at once.
        If IgnoreCertErrors Then
            MsgDone(MsgBoxResult.Ok)
            Exit Sub
        End If
        Dim s As String = ""
        ' An error code not listed here leaves the text empty, but the OK/Cancel dialog is still
        ' shown.
        Select Case work(2)
            Case "ERROR_INTERNET_SEC_CERT_CN_INVALID" : s = strings.error_internet_sec_cert_cn_invalid
            Case "ERROR_INTERNET_SEC_CERT_DATE_INVALID" : s = strings.error_internet_sec_cert_date_invalid
            Case "ERROR_INTERNET_INVALID_CA" : s = strings.error_internet_invalid_ca
            Case "ERROR_INTERNET_SEC_CERT_ERRORS" : s = strings.error_internet_sec_cert_errors
            Case "ERROR_INTERNET_SEC_CERT_REV_FAILED" : s = strings.error_internet_sec_cert_rev_failed
        End Select
        StandardDialogs.MsgBox.Show(s, StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf MsgDone)
    End Sub

    ''' <summary>
    ''' MsgDone opens a write queue under the name saved by Show, sends "ok" or "cancel", and closes
    ''' it again; if the queue can't be created, no answer is sent.
    ''' </summary>
    Private Sub MsgDone(ByVal result As System.Windows.Forms.DialogResult)
        Dim CEMsgq As New CEMsgQueue()
        If CEMsgq.Create(QName, CEMsgQueue.MAX_MSG_LEN) Then
            If result = MsgBoxResult.Ok Then
                CEMsgq.Send("ok")
            Else
                CEMsgq.Send("cancel")
            End If
            CEMsgq.Close()
        End If
    End Sub
End Class
End Namespace
