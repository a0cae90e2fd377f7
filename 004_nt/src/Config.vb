' Loads the device-wide settings once from Config.xml in the local folder and keeps them in shared
' fields that the rest of the program reads directly. init must run before those fields are used,
' because it fills each one through a GetOrInit call that takes a section, a key and a default.
' Several values are derived from other ones, so their order in init matters. The class also turns
' VarioLib.DeviceInfo byte arrays into serial numbers and IDs. After loading, init writes DeviceID
' and the language to the registry and builds CultureInfo.
Imports System.Globalization
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Public Class Config
    Public Enum enUI_Style
        screenreader = 1
        conversational = 2
    End Enum

    ''' <summary>
    ''' Filled by init from the "UserFolderName" key, with "User" as the default.
    ''' </summary>
    Friend Shared UserFolder As String = ""
    Friend Shared SoftwarePackageVersion As String

    Public Shared UI_Style As enUI_Style

    Public Shared Ambient_Fahrenheit As Boolean = False
    Public Shared Ambient_feet As Boolean = False
    Public Shared Ambient_psi As Boolean = False

    'General
    Friend Shared DeviceLanguage As Integer
    Public Shared CultureInfo As System.Globalization.CultureInfo
    Friend Shared SystemVoice As String
    Friend Shared ReadingVoice As String
    ''' <summary>
    ''' Only init assigns this. When it is True, init writes the configuration file back through
    ''' SaveConfigInfo.
    ''' </summary>
    Private Shared _editlocalize As Boolean
    Public Shared ReadOnly Property EditLocalize() As Boolean
        Get
            Return _editlocalize
        End Get
    End Property
    Friend Shared BrailleTableB2U As String
    Friend Shared BrailleTableU2B As String
    ''' <summary>
    ''' Joins the Braille folder with the table name read by init, so the path ends in a backslash
    ''' until init has set BrailleTableB2U.
    ''' </summary>
    Public Shared Function BrailleTableFileB2U() As String
        Return Strings.Pathes.Braille & "\" & BrailleTableB2U
    End Function
    Public Shared Function BrailleTableFileU2B() As String
        Return Strings.Pathes.Braille & "\" & BrailleTableU2B
    End Function
    Friend Shared KeyboardLayout As String
    Friend Shared MainMenuItemOrder As String
    Friend Shared BackupAppointmentsToXML As Boolean = True

    ''' <summary>
    ''' Holds entries in the form "type:properties" separated by "|". GetDeviceProperties parses it.
    ''' init replaces this initial value with the "Localization_DeviceProperties" key.
    ''' </summary>
    Friend Shared Localization_AllDeviceProperties As String = "PRONTO_18:|PRONTO_QS:"
    Friend Shared DeviceProperties As String
    Friend Shared FetchIPSMMutex As Boolean
    ''' <summary>
    ''' init reads this from the key "WaittimeAfterSuspend", not from a key with this name.
    ''' </summary>
    Friend Shared WaittimeAfterWakeup As Integer
    Friend Shared ShowApplication_Timeout As Integer
    Friend Shared ExternalLCD As Boolean
    Friend Shared FileList_ShowAll As Boolean
    Friend Shared OneHandMode_Enable As Boolean
    Friend Shared CheckForegroundWindow As Boolean
    Friend Shared WindowsToBeClosed As String
    Friend Shared LogActiveWindows As Boolean
    Public Shared ShortkeySeparatorChar As String = ""
    Friend Shared LocalizeFolder As String

    Friend Shared PreloadedNotetakerDLLs As String
    Friend Shared Battery_mV_Empty As Integer
    Friend Shared Battery_mV_Resume As Integer
    Friend Shared Battery_mV_SuspendWarning As Integer
    Friend Shared Battery_mV_Suspend As Integer

    ''' <summary>
    ''' Builds the text from printable ASCII bytes (32 to 126). At the first byte outside that range
    ''' it drops the partial text and returns every byte as dotted decimal. For example, {65,66}
    ''' gives "AB" and {65,5} gives "65.5". An empty array gives "".
    ''' </summary>
    Public Shared Function SerialNumber() As String
        'EuropaHW 2.0 SerialNumber (15 digits) cannot be converted to a string 
        Dim bytes As Byte() = VarioLib.DeviceInfo.DeviceSerialNumber
        SerialNumber = ""
        For Each b As Byte In bytes
            If b < 32 Or b > 126 Then
                Return GetNumString(bytes)
            Else
                SerialNumber &= ChrW(b)
            End If
        Next
    End Function

    ''' <summary>
    ''' Uses the same printable-or-dotted rule as SerialNumber, but on the PCB serial bytes.
    ''' </summary>
    Public Shared Function PCBSerialNumber() As String
        'EuropaHW 2.0 SerialNumber (15 digits) cannot be converted to a string 
        Dim bytes As Byte() = VarioLib.DeviceInfo.PCBSerialNumber
        PCBSerialNumber = ""
        For Each b As Byte In bytes
            If b < 32 Or b > 126 Then
                Return GetNumString(bytes)
            Else
                PCBSerialNumber &= ChrW(b)
            End If
        Next
    End Function

    ''' <summary>
    ''' Puts "." before each byte and then cuts the first dot off, so {1,2,3} gives "1.2.3". Both
    ''' callers pass arrays that have at least one byte, so the leading dot is always there when
    ''' Substring(1) runs.
    ''' </summary>
    Private Shared Function GetNumString(ByVal ba As Byte()) As String
        Dim str As String = ""
        For Each b As Byte In ba
            str &= "." & b.ToString
        Next
        GetNumString = str.Substring(1)
    End Function
    ''' <summary>
    ''' Takes only the first 8 bytes of CpuId as dotted decimal. The array must hold at least 8
    ''' bytes, or the index throws.
    ''' </summary>
    Public Shared Function DeviceID() As String
        Dim ba As Byte() = VarioLib.DeviceInfo.CpuId
        Dim bi As Integer
        Dim str As String = ""
        For bi = 0 To 7
            str &= "." & ba(bi).ToString
        Next
        DeviceID = str.Substring(1)
    End Function
    Public Shared Function DeviceType() As VarioLib.DeviceInfo.ProntoDeviceTypes
        Return VarioLib.DeviceInfo.DeviceType
    End Function
    Public Shared Function HardwareRevisionMainboard() As Integer
        Return VarioLib.DeviceInfo.HardwareRevisionMainboard
    End Function
    Public Shared Function HardwareRevisionModule() As Integer
        Return VarioLib.DeviceInfo.HardwareRevisionModule
    End Function
    Public Shared Function DeviceHasVolumeControl() As Boolean
        Return nt.ProntoLib2.Utilities.HasVolumeControl()
    End Function
    Public Shared Function DeviceHasBrailleKeyboard() As Boolean
        DeviceHasBrailleKeyboard = nt.ProntoLib2.Utilities.HasBrailleKeyboard()
    End Function
    Public Shared Function DeviceHasQwertKeyboard() As Boolean
        DeviceHasQwertKeyboard = nt.ProntoLib2.Utilities.HasQWERTYKeyboard()
    End Function
    Public Shared Function DeviceHasBrailleLine() As Boolean
        Dim HasBrailleLine As Boolean = True
        Return HasBrailleLine
    End Function

    ''' <summary>
    ''' Returns the text after "typename:" for the first entry whose prefix is the DeviceType enum
    ''' name. For example, if the name is "Foo" and the entry is "Foo:a,b", the result is "a,b". If
    ''' no entry matches, the result is "".
    ''' </summary>
    Private Shared Function GetDeviceProperties() As String
        Dim allprops() As String = Localization_AllDeviceProperties.Split("|"c)
        For Each prop As String In allprops
            If prop.StartsWith(DeviceType.ToString & ":") Then
                Return prop.Substring(DeviceType.ToString.Length + 1)
            End If
        Next
        Return ""
    End Function

    Friend Shared Sub init()
        Dim hf As clsXMLCfgFile = New clsXMLCfgFile
        Dim isConfigsetup As Boolean = False
        Dim fn As String

        fn = Strings.Pathes.Local & "\"
        fn &= "Config.xml"
        isConfigsetup = True

        hf.OpenConfigInfo(fn)

        With hf
            SoftwarePackageVersion = .GetOrInitString("Pronto", "SoftwarePackageVersion", "unknown")
            ' The stored integer is cast to the enum without a range check, so a value other than
            ' 1 or 2 stays as a raw number.
            UI_Style = CType(.GetOrInitInt32("Pronto", "UI_Style", enUI_Style.screenreader), enUI_Style)

            '***General Settings
            DeviceLanguage = .GetOrInitInt32("Pronto", "DeviceLanguage", &H409)

            SystemVoice = .GetOrInitString("Pronto", "SystemVoice", "Justin")
            ReadingVoice = .GetOrInitString("Pronto", "ReadingVoice", "Justin")
            _editlocalize = .GetOrInitBool("Pronto", "EditLocalize", False)
            BrailleTableB2U = .GetOrInitString("Pronto", "BrailleTableB2U", "europa.b2u")
            BrailleTableU2B = .GetOrInitString("Pronto", "BrailleTableU2B", "europa.u2b")
            KeyboardLayout = .GetOrInitString("Pronto", "KeyboardLayout", "German")
            MainMenuItemOrder = .GetOrInitString("Pronto", "MainMenuItemOrder", "Editor,Calendar,Voice,ProntoTimer,NewApplications,FileManager")
            ' Must be read before the next line, because GetDeviceProperties parses this field.
            Localization_AllDeviceProperties = .GetOrInitString("Pronto", "Localization_DeviceProperties", "Pronto18:|ProntoQS:")
            DeviceProperties = GetDeviceProperties()

            'Debug options. Here can be overridden general Config
            FetchIPSMMutex = .GetOrInitBool("Debug", "FetchIPSMMutex", True)
            WaittimeAfterWakeup = .GetOrInitInt32("Debug", "WaittimeAfterSuspend", 500)
            ShowApplication_Timeout = .GetOrInitInt32("Debug", "ShowApplication_Timeout", 4000)
            LocalizeFolder = .GetOrInitString("Pronto", "LocalizeFolderName", "Localize")
            UserFolder = .GetOrInitString("Pronto", "UserFolderName", "User")
            ExternalLCD = .GetOrInitBool("Debug", "ExternalLCD", False)
            PreloadedNotetakerDLLs = .GetOrInitString("Pronto", "PreloadedNotetakerDLLs", "ProntoHelpers.DLL,RichEdCt.DLL,liblouis.DLL,sqlceme30.dll,sqlcese30.dll,sqlceqp30.dll,ziphelper.dll")
            FileList_ShowAll = .GetOrInitBool("Debug", "FileList_ShowAll", False)
            OneHandMode_Enable = .GetOrInitBool("Pronto", "OneHandMode", False)
            WindowsToBeClosed = .GetOrInitString("Pronto", "WindowsToBeClosed", "Windows CE Networking,USB-Status: User Authenticated")
            CheckForegroundWindow = .GetOrInitBool("Pronto", "CheckForegroundWindow", False)
            LogActiveWindows = .GetOrInitBool("Pronto", "LogActiveWindows", False)
            Battery_mV_Empty = .GetOrInitInt32("Debug", "Battery_mV_Empty", 0)
            Battery_mV_Resume = .GetOrInitInt32("Debug", "Battery_mV_Resume", 0)
            Battery_mV_SuspendWarning = .GetOrInitInt32("Debug", "Battery_mV_SuspendWarning", 0)
            Battery_mV_Suspend = .GetOrInitInt32("Debug", "Battery_mV_Suspend", 0)

            Ambient_Fahrenheit = .GetOrInitBool("Pronto", "Ambient_Fahrenheit", False)
            Ambient_feet = .GetOrInitBool("Pronto", "Ambient_feet", False)
            Ambient_psi = .GetOrInitBool("Pronto", "Ambient_psi", False)

            ShortkeySeparatorChar = .GetOrInitString("Pronto", "ShortkeySeparatorChar", "")

            ' The configuration file is written back only in EditLocalize mode.
            If Config.EditLocalize Then
                .SaveConfigInfo()
            End If
        End With

        hf = Nothing

        If Not isConfigsetup Then
            'Play a notify sound
            playNotify()
        End If
        'FillRegistry: reg doesn't work under winCE, so we fill it manually 
        nt.Tools.Registry.SetValue("SOFTWARE\BAUM\Pronto", "DeviceID", Config.DeviceID, RegistryValueKind.String)
        nt.Tools.Registry.SetValue("SOFTWARE\BAUM\Pronto", "DeviceLangID", DeviceLanguage.ToString, RegistryValueKind.String)

        ' The CultureInfo constructor throws for an unknown culture ID. The error is logged
        ' through err_file, which must already exist, and the current culture is used instead.
        Try
            CultureInfo = New System.Globalization.CultureInfo(DeviceLanguage)
        Catch ex As Exception
            err_file.write("DeviceLanguage " & DeviceLanguage.ToString & " not valid", True)
            CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        End Try

    End Sub

    ''' <summary>
    ''' Switches the codec speaker on and waits 100 ms before playing. The 2-second sleep keeps the
    ''' speaker on while the sound plays, then switches it off, so the caller is blocked for about
    ''' 2.1 s. If the file is missing, nothing happens.
    ''' </summary>
    Private Shared Sub playNotify()
        Dim fn As String = "\Flashdisk\Pronto\Beep\notify.wav"

        If System.IO.File.Exists(fn) Then
            Dim pc As New nt.ProntoLib2.Codec
            pc.Speaker = True
            System.Threading.Thread.Sleep(100)

            Dim p As New nt.ProntoLib2.SoundPlayer
            p.Play(fn)
            System.Threading.Thread.Sleep(2000)
            pc.Speaker = False
        End If

    End Sub

End Class
