' Registry wraps writing and deleting keys under HKEY_LOCAL_MACHINE and silently ignores every
' failure. Watchdog sends numbered commands to a separate window whose title starts with "PRONTO
' WatchDog". SendCmd gets a system-wide message id for the name WM_PRONTO_WD_CONTROL, and SendMsg
' delivers the command in WParam to that window and returns the result as an integer. The window
' handle is found once by enumerating top-level windows and then reused from a shared field.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Namespace Tools
Public Class Registry


    ''' <summary>
    ''' If the path is missing, OpenSubKey yields Nothing and the resulting exception is swallowed
    ''' like any other, so the caller gets no sign of failure.
    ''' </summary>
    Public Shared Sub DeleteSubKey(ByVal path As String, ByVal key As String)
        Try
            Dim RegKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path, True)
            Try
                RegKey.DeleteSubKeyTree(key)
            Finally
                RegKey.Close()
            End Try
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub SetValue(ByVal path As String, ByVal key As String, ByVal value As Object, Optional ByVal ValueKind As Microsoft.Win32.RegistryValueKind = RegistryValueKind.String)

        Try
            ' CreateSubKey opens the path, or creates it when it does not exist, before the value
            ' is written; the value kind defaults to String.
            Dim RegKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(path)
            RegKey.SetValue(key, value, ValueKind)
            RegKey.Close()
        Catch ex As Exception
        End Try

    End Sub

End Class ' Registry


Friend Class Watchdog

    ''' <summary>
    ''' Members number from 0 in declaration order and are sent as that number, so inserting or
    ''' reordering members changes the command each name sends.
    ''' </summary>
    Enum enWatchdogCmd As Integer
        START_PRONTO = 0
        STOP_PRONTO
        RESTART_PRONTO
        UPDATE_PRONTO
        RESTORE_PRONTO
        START_REMOTE_DISP
        STOP_REMOTE_DISP
        START_PRONTO_TESTER
        STOP_PRONTO_TESTER
        BURN_OS6_IMAGE
        SHOW_WD_WINDOW
        KILL_WATCH_DOG
        CLEAN_UPDATE_PRONTO
        ERASE_PSM
        UPDATE_BOOT_LOADER
        BURN_OS5_IMAGE
        WARM_RESET
        BURN_BIOS
    End Enum


    Private Declare Function RegisterWindowMessage Lib "CoreDLL.DLL" (ByVal MessageName As String) As Integer
    Private Declare Function EnumWindows Lib "CoreDLL.DLL" (ByVal enum_func As fnEnumWnd, ByVal LParam As Integer) As Integer
    Private Declare Function GetWindowTextLength Lib "CoreDLL.DLL" (ByVal Hwnd As IntPtr) As Integer
    Private Declare Function GetWindowText Lib "CoreDLL.DLL" (ByVal Hwnd As IntPtr, ByVal lpText As IntPtr, ByVal len As Integer) As Integer

    Private Delegate Function fnEnumWnd(ByVal Hwnd As IntPtr, ByVal LParam As Integer) As Integer

    ''' <summary>
    ''' Once found, the handle stays cached for the rest of the process; nothing here resets it.
    ''' </summary>
    Private Shared HwndWatchdog As IntPtr = IntPtr.Zero


    Public Shared Function SendCmd(ByVal cmd As enWatchdogCmd) As Integer
        Dim MsgID, Res As Integer
        ' RegisterWindowMessage returns the same id for the same name in every process, which lets
        ' the watchdog recognise the message.
        MsgID = RegisterWindowMessage("WM_PRONTO_WD_CONTROL")
        Res = SendMsg(MsgID, CType(CInt(cmd), IntPtr), IntPtr.Zero)
        Return Res
    End Function


    Private Shared Function CheckHwnd() As Boolean
        If (HwndWatchdog = IntPtr.Zero) Then
            EnumWindows(AddressOf EnumWnd, 0)
        End If

        Return (Not HwndWatchdog = IntPtr.Zero)
    End Function

    ''' <summary>
    ''' EnumWindows callback: returning 0 stops the enumeration once the watchdog is found, and 1
    ''' continues to the next window.
    ''' </summary>
    Private Shared Function EnumWnd(ByVal Hwnd As IntPtr, ByVal LParam As Integer) As Integer
        If (Not Hwnd = IntPtr.Zero) Then
            Dim L As Integer = GetWindowTextLength(Hwnd)
            If (L > 0) Then
                ' 2 * (L + 1) bytes give room for L UTF-16 characters plus a terminator; the title
                ' is then read as exactly L characters and matched by prefix, ignoring case.
                Dim Buf As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(2 * (L + 1))
                GetWindowText(Hwnd, Buf, 2 * (L + 1))
                Dim Title As String = Marshal.PtrToStringUni(Buf, L)
                Marshal.FreeHGlobal(Buf)
                If (Title.ToLower.StartsWith("PRONTO WatchDog".ToLower)) Then
                    HwndWatchdog = Hwnd
                    Return 0
                End If
            End If
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Returns 0 when no watchdog window can be found, so callers cannot tell this from a command
    ''' that returned 0.
    ''' </summary>
    Private Shared Function SendMsg(ByVal msg As Integer, ByVal WParam As IntPtr, ByVal LParam As IntPtr) As Integer
        If (CheckHwnd()) Then
            Dim m As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(HwndWatchdog, msg, WParam, LParam)
            Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(m)
            Return CType(m.Result, IntPtr).ToInt32()
        End If
        Return 0
    End Function

End Class ' Watchdog
End Namespace
