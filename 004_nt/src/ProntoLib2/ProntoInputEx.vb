' Holds shared keyboard state: a layout list, three events for keyboard, PIC error and
' function-key input, plus autorepeat and mode settings.
Option Strict

Imports System.Security.Permissions


Namespace ProntoLib2
Public Class ProntoInputEx

    Public Class KeyboardLayoutCollection
        Inherits System.Collections.ArrayList

        ''' <summary>
        ''' Starts as Nothing and the shared list starts empty, so callers must handle having no
        ''' current layout.
        ''' </summary>
        Public CurrentLayout As ProntoInputEx.KeyboardLayout = Nothing

    End Class

    Public Shared KeyboardLayouts As New ProntoInputEx.KeyboardLayoutCollection

    Public Class KeyboardLayout
        Public Name As String = "not available"

    End Class

    ''' <summary>
    ''' EatKey is ByRef, so a handler can hand a decision back to whoever raises the event.
    ''' </summary>
    Public Delegate Sub OnKeyboardEventHandler(ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)
    Public Shared Event OnKeyboard As OnKeyboardEventHandler


    Public Delegate Sub OnPICErrorEventHandler(ByVal ErrorCode As Integer, ByVal TimeStamp As Long)
    Public Shared Event OnPICError As OnPICErrorEventHandler

    Public Delegate Sub OnFnKeyEventHandler(ByVal ScanCode As Integer, ByVal Flags As Integer, ByVal TimeStamp As Long)
    Public Shared Event OnFnKey As OnFnKeyEventHandler

    Public Shared KeyboardAutorepeatInitialDelay As Integer = 0
    Public Shared KeyboardAutorepeatRate As Integer = 0
    Public Shared KeyboardMode As Integer = 2


End Class
End Namespace
