' Declares callback signatures for connection, contact-data and dial requests; each takes two
' strings, an integer type or ID, and a ByRef process state.
Option Strict

Namespace Applications.Connection
    Public Delegate Sub Del_GeneralConnection(ByVal strOne As String, ByVal strTwo As String, ByVal ConnectionID As Integer, ByRef intProcessState As Integer)
    Public Delegate Sub Del_ContactData(ByVal strContactData As String, ByVal strShow As String, ByVal ContactDataTyp As Integer, ByRef intProcessState As Integer)
    Public Delegate Sub Del_Dial(ByVal strDialTo As String, ByVal strShow As String, ByVal DialTyp As Integer, ByRef intProcessState As Integer)
End Namespace
