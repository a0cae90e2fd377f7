' Starts the notetaker application: RunPronto sets the web request certificate policy, calls
' LoadPronto and then runs the Windows Forms message loop on the main menu form. LoadPronto
' initializes the shared subsystems in a fixed order: error log and config first, then braille
' output, strings and globals, audio, form reader, keyboard and power. It then writes a version
' report, loads plug-in DLLs by reflection, shows the menu and arms a one-shot timer whose tick
' marks loading as finished. Start failures are written to the error log and, when the sound file
' exists, signaled by playing it.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Reflection

Public Class Loader

    ''' <summary>
    ''' The certificate policy and Expect100Continue are set before anything loads, so they apply to
    ''' every web request made later in the process. Application.Run blocks until the main menu form
    ''' closes.
    ''' </summary>
    Public Shared Sub RunPronto()
        'Certificate check policy
        System.Net.ServicePointManager.CertificatePolicy = New TrustAllPolicy()
        System.Net.ServicePointManager.Expect100Continue = True

        debugsci.write("Run...")
        Try
            LoadPronto()
            ' LoadPronto is expected to assign ProntoMenu; throwing here sends a missing menu into
            ' the same logging and sound signal as any other start failure.
            If ProntoMenu Is Nothing Then Throw New Exception("Couldn't load Pronto")
            Application.Run(ProntoMenu)
        Catch ex As Exception
            ' An exception carrying the Updates exit message is a requested termination rather
            ' than a failure, so it is neither logged nor signaled.
            If ex.Message = Updates.Exception_Msg_Exit Then Exit Sub
            ' err_file is created at the start of LoadPronto, so it is still Nothing if the
            ' failure happened before that point.
            If Not err_file Is Nothing Then
                err_file.write("Error: " & ex.Message, False)
                If Not String.IsNullOrEmpty(ex.StackTrace) Then err_file.write(ex.StackTrace, False)
            End If
            Try
                'Hörbare Rückmeldung, dass der Start nicht geklappt hat
                Audio.BusyBeep_Stop(True)
                ' The busy beep started during loading is stopped first so it does not overlap the
                ' finish sound. The speaker is switched on 100 ms before playing and switched off
                ' again after a one-second wait.
                Dim file As String = "\Flashdisk\Pronto\Beep\FINISHED.WAV"
                If System.IO.File.Exists(file) Then
                    Codec.Speaker = True
                    System.Threading.Thread.Sleep(100)
                    Dim snd As New VarioLib.SoundPlayer()
                    snd.Play(file, False)
                    System.Threading.Thread.Sleep(1000)
                    Codec.Speaker = False
                End If
            Catch ex2 As Exception
                'nur wenn gar nix mehr geht
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' The steps run in a fixed sequence. err_file exists before anything can write to it, and
    ''' Config is initialized before GetVersions reads device data from it. Braille messages stay
    ''' suppressed from the start message until loading ends.
    ''' </summary>
    Private Shared Sub LoadPronto()
        debugsci.timerStart("Load Pronto")

        'Initialization required objecten
        err_file = New clsErrorFile("errorlog.txt") 'Einträge bis zum Start erfolgen in errorlog.txt
        Config.init()
        syslog_file = New clsLogFile(Strings.Pathes.User & "\Syslog.txt")
        clsXMLCfgFile.init_defaults()
        nt.Braille.init() 'Hier wird nicht nur die init für Braille.vb gemacht, sondern auch für einige Codec-Eigenschaften
        nt.Braille.clear_braille()
        nt.Braille.showStartMsg()
        nt.Braille.SuppressMessages = True

        GetVersions()

        nt.Strings.init()
        nt.DateTime.init()
        nt.Globals.init()
        nt.BrailleCoding.BrailleServices.init()

        'myAudio will daheim sein, bevor FormReader.init was sput
        If VarioLib.BrailleDisplayMode.Running = True Then VarioLib.BrailleDisplayMode.Stop()
        nt.Audio.init()
        nt.Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Start.wav", True)

        'Create a new FolderForm before initializing the FolderReader
        nt.FormReader.Init()

        Keyboard.init()
        Power.init()
        nt.ProntoMenu = New nt.ProntoMainMenu()

        ' The editor is created when Config.EditLocalize is set or when Editor.xml exists in the
        ' localization path, and it stays reachable through nt.Editor.MyInstance.
        If Config.EditLocalize Or System.IO.File.Exists(Strings.Pathes.Localize(-1) & "\Editor.xml") Then
            Dim edit As New nt.Editor()
            nt.Editor.MyInstance = edit
        End If
        nt.BrailleDisplayMode.init()
        ' SortMenu runs only after every plug-in DLL in both folders has been loaded.
        LoadApplications()
        nt.AppManager.SortMenu()
        If Config.LogActiveWindows Then Tools.Logfile.write("Notetaker: start: ProntoMenu.Show()")
        ProntoMenu.Show()

        Power.ResetCounter()

        ShowErrorMessage()

        clsXMLCfgFile.Flush()
        nt.Audio.BusyBeep_Stop(True)
        nt.Braille.SuppressMessages = False

        ' A Windows Forms timer tick is delivered through the message loop, so this 10 ms timer
        ' fires only once Application.Run is running the menu. In other words, OnLoadFinished is
        ' raised after LoadPronto has returned.
        Tmr = New Timer()
        Tmr.Interval = 10
        Tmr.Enabled = True
    End Sub
    Private Shared WithEvents Tmr As Timer
    ''' <summary>
    ''' The timer is disabled and dropped on its first tick, so the busy status is cleared and
    ''' OnLoadFinished is raised only once.
    ''' </summary>
    Private Shared Sub Tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tmr.Tick
        Tmr.Enabled = False
        Tmr = Nothing

        busy.NotetakerLoading = enBusyStatus.free
        nt.AppManager.RaiseEvent_OnLoadFinished()
    End Sub

    ''' <exclude/>
    Private Shared Sub ShowErrorMessage()
        ' Messages collected by err_file during loading are only written to the debug output; an
        ' empty log does nothing.
        Dim t As String = err_file.Messages
        If t = "" Then
            Exit Sub
        Else
            debugsci.write("Error: " & t)
        End If
    End Sub

    ''' <summary>Trys to get the Version of all main-components</summary>
    Private Shared Sub GetVersions()
        'Version einlesen
        Dim info As String = "Device-ID: " & Config.DeviceID & vbNewLine
        info &= "Device Serial number: " & Config.SerialNumber & vbNewLine
        info &= "PCB Serial number: " & Config.PCBSerialNumber & vbNewLine
        info &= "Software-Package " & Config.SoftwarePackageVersion & vbNewLine

        ' The folder of the executing assembly's first module is where Notetaker.exe, VarioLib.dll
        ' and every ntApp*.dll are looked up for the report.
        Dim dir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName)

        Globals.version_NoteTaker = GetVersionOfAssembly(dir & "\Notetaker.exe")
        info &= "Notetaker.exe " & Globals.version_NoteTaker & vbNewLine
        info &= "VarioLib.dll " & GetVersionOfAssembly(dir & "\VarioLib.dll") & vbNewLine

        Dim di3 As New System.IO.DirectoryInfo(dir)
        If di3.Exists Then
            Dim files As System.IO.FileInfo() = di3.GetFiles("ntApp*.dll")
            If files.GetLength(0) > 0 Then
                For Each fi As System.IO.FileInfo In files
                    info &= fi.Name & " " & GetVersionOfAssembly(fi.FullName) & vbNewLine
                Next
            End If
        End If


        ' If any device query throws, a single error line is appended in place of the remaining
        ' hardware details; lines appended before the failure stay in the report.
        Try
            'Geht noch nicht auf dem PC
            Dim v As New nt.ProntoLib2.Versions()
            Globals.version_Image = VarioLib.DeviceInfo.OSVersion
            Globals.version_Firmware = VarioLib.DeviceInfo.FirmwareVersion
            info &= "OS " & Globals.version_Image & vbNewLine
            info &= "Driver " & VarioLib.DeviceInfo.DriverVersion & vbNewLine
            info &= "BIOS " & Globals.version_Firmware & vbNewLine
            info &= "BootLoader " & VarioLib.DeviceInfo.BootloaderVersion & vbNewLine
            info &= Config.DeviceType().ToString & vbNewLine

            info &= "Hardware-Revision Mainboard: " & VarioLib.DeviceInfo.HardwareRevisionMainboard.ToString() & vbNewLine
            info &= "Hardware-Revision Module: " & VarioLib.DeviceInfo.HardwareRevisionModule.ToString() & vbNewLine
            info &= "Hardware- PerContr: " & VarioLib.DeviceInfo.PeripheralControllerType.ToString() & vbNewLine

        Catch ex As Exception
            info &= "Error trying to use VarioLib" & vbNewLine
        End Try

        ' FileMode.Create overwrites any earlier VersionInfo.txt in the current directory;
        ' Encoding.Default writes it in the system ANSI code page.
        Dim fs0 As New System.IO.FileStream("VersionInfo.txt", IO.FileMode.Create)
        Dim vFile As New System.IO.StreamWriter(fs0, System.Text.Encoding.Default)
        vFile.Write(info)
        vFile.Close()
        fs0.Close()
    End Sub

    Private Shared Function GetVersionOfAssembly(ByVal ass As System.Reflection.Assembly) As String
        Dim str As String = ass.FullName
        Dim i As Integer = str.IndexOf("Version")
        If i >= 0 Then
            Dim len As Integer = str.IndexOf(",", i)
            If len < 0 Then
                str = str.Substring(i)
            Else
                str = str.Substring(i, len - i)
            End If
        End If

        Return str
    End Function

    ''' <summary>
    ''' Assembly.LoadFrom loads the file into the process. Any failure, such as a missing file or a
    ''' non-.NET DLL, yields "Version not available" instead of an exception.
    ''' </summary>
    Private Shared Function GetVersionOfAssembly(ByVal filename As String) As String
        Dim str As String

        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(filename)
            str = GetVersionOfAssembly(ass)
        Catch ex As Exception
            str = "Version not available"
        End Try

        Return str
    End Function

    ''' <summary>Loads all Applications into the GUI.</summary>
    ''' <remarks>Applications are searched in \Flashdisk\Pronto and \Flashdisk\Pronto\Applications</remarks>
    Private Shared Sub LoadApplications()
        ' Both the local folder and its Applications subfolder are scanned with *.dll, so every
        ' DLL found there is tried, not only ntApp ones.
        Dim di As New System.IO.DirectoryInfo(Strings.Pathes.Local)
        InstAppsInDir(di, "*.dll")

        di = New System.IO.DirectoryInfo(Strings.Pathes.Local & "\Applications")
        InstAppsInDir(di, "*.dll")
    End Sub

    ''' <summary>Load all applications in a specific directory into memory.</summary>
    ''' <param name="di">Directory-Info, where to search for Apps</param>
    ''' <param name="searchPattern">Search-Pattern to identify all Apps (eg. ntApp*.dll)</param>
    Private Shared Sub InstAppsInDir(ByVal di As System.IO.DirectoryInfo, ByVal searchPattern As String)
        Dim fi As System.IO.FileInfo
        Dim files As System.IO.FileInfo()

        ' A missing directory is skipped silently.
        If Not di.Exists Then Exit Sub

        'get all ntApp*.dlls and call 'load'
        files = di.GetFiles(searchPattern)
        If files.GetLength(0) > 0 Then
            For Each fi In files
                CallLoader(fi.FullName)
            Next
        End If
    End Sub

    ''' <summary>Loading all ntApp-DLLs and calls its 'load'-method</summary>
    ''' <param name="fullName">Filename with path</param>
    Private Shared Sub CallLoader(ByVal fullName As String)
        ' For a module named ntAppX.dll, the type ntAppX.Loader is looked up and its public method
        ' "load" is taken. An instance is then created with the default constructor, and load is
        ' invoked with no arguments. A DLL without that type is only reported to the debug output.
        ' Any exception, including one thrown inside load, is logged to err_file, and loading
        ' continues with the next file.
        Dim loaderMethod As MethodInfo = Nothing
        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(fullName)
            Dim modul As [Module] = ass.GetModules()(0)

            Dim nameofLoaderModule As String = nt.Strings.Pathes.remove_ext(modul.Name) & ".Loader"
            Dim loaderModule As System.Type = modul.GetType(nameofLoaderModule)
            If loaderModule Is Nothing Then
                debugsci.write("CallLoader: module '" & nameofLoaderModule & "' not found!")
            Else
                loaderMethod = loaderModule.GetMethod("load")
            End If

            'if method exists, call it
            If Not loaderMethod Is Nothing Then
                Dim apploader As Object = ass.CreateInstance(loaderModule.ToString)
                loaderMethod.Invoke(apploader, Nothing)
            End If
        Catch ex As Exception
            'nothing we can do
            err_file.write("CallLoader: " & fullName & ": " & ex.ToString(), False)
        End Try
    End Sub

End Class

''' <summary>
''' The certificate is accepted only when certificateProblem is zero, that is, when the framework
''' reported no problem with it.
''' </summary>
Public Class TrustAllPolicy
    Implements System.Net.ICertificatePolicy

    Public Function CheckValidationResult(ByVal srvPoint As System.Net.ServicePoint, _
       ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
       ByVal request As System.Net.WebRequest, _
       ByVal certificateProblem As Integer) _
           As Boolean Implements System.Net.ICertificatePolicy.CheckValidationResult

        Return certificateProblem = 0
    End Function
End Class
