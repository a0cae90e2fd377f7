''' <summary>
''' Runs a device update from a zip file in three steps. FillControls lists the archive, extracts
''' description.xml into the temp folder and notes which top-level folders it holds. prepare checks
''' free space, unzips everything, verifies checksums, can copy user settings and waits for mains
''' power. updateNow then either swaps the application folder and the OS file in place, or stages
''' them for the next start and moves child-update files, and finally restarts. updateStatus is the
''' one place that turns the current enStatus into enabled controls, focus and status text, so every
''' step reports through it. The shared members can apply a staged or embedded update without the
''' form being shown, and all logging goes through writeLogfile, which can hold lines back until the
''' next unbuffered call.
''' </summary>
Public Class clsUpdate

#Region " variables and constants "

	''' <summary>
	''' The same location is also written out literally as "\Temp\UPDATE\..." further down, so
	''' changing this value means changing those paths too.
	''' </summary>
	Private Const TempFolder As String = "\Temp\UPDATE"
	''' <summary>
	''' Default user-facing texts; the busy messages that contain _PERCENT_ are passed to the
	''' percent variant of the busy indicator.
	''' </summary>
	Friend Class Update_Strings
		Public busymsg_openingUpdate As String = "opening update..."
		Public busymsg_unzipping As String = "unzip update _PERCENT_%"
		Public busymsg_checkCrc As String = "check update _PERCENT_%"
		Public busymsg_restartNT As String = "restarting..."
		Public busymsg_restartOS As String = "rebooting..."
		Public busymsg_startDeviceUpdate As String = "rebooting (2x)..."
		Public err_updateFailedCrc As String = "Update failed (crc). Please check update-file."
		Public status_validUpdate As String = "Update can be installed on this device."
		Public status_noValidFile As String = "This is no valid update-file."
		Public status_updateNotAllowed As String = "This update is not suitable for this device."
		Public status_preparationFailed As String = "preparation failed. Please check update-file."
		Public status_notEnoughMemory As String = "Not enough memory for update. Please cleanup memory."
		Public status_powerNeeded As String = "Please connect to the power-supply to get ready for update."
		Public status_readyForInstall As String = "You are ready to install the update now."
		Public updateFilePrefix_flashdisk As String = "fd "
		Public updateFilePrefix_stick As String = "st "
	End Class
	''' <summary>
	''' Nothing until it is assigned; every message lookup in this class reads through it, so it
	''' must be set before FillControls, prepare or updateOnStart run.
	''' </summary>
	Friend Shared str As Update_Strings

	''' <summary>
	''' Evaluated once when the type is initialised, so the user path in effect at that moment is
	''' used for the whole run.
	''' </summary>
	Private Shared ReadOnly logFileName As String = nt.Strings.Pathes.User & "\Updatelog.txt"

#End Region

#Region " constructor and MyNew "

	Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		MyNew()
	End Sub

	''' <summary>
	''' Handlers are added each time this runs, so it is called once, from New.
	''' </summary>
	Public Sub MyNew()
		FormReader = New nt.FormReader(CType(Me, Form), True)
		With FormReader
			.LocalizeControls("SystemTools.xml", Nothing)
			.SetCancelButton(BT_Cancel)
		End With
		' Both are shared events of SetupUtils; these handlers forward their percentages to the
		' busy indicator, and the crc handler weights them per file.
		AddHandler SetupUtils.OnUnzipProgress, AddressOf OnUnzipProgress
		AddHandler SetupUtils.OnCrcProgress, AddressOf OnCrcProgress
	End Sub

#End Region

#Region " form-logic "

	Private WithEvents FormReader As nt.FormReader

#Region "private variables"
	' content of update-file:
	Private UpdateFileName As String = ""
	' these variables contain a description if contained subfolders:
	Private flag_HasUpgrade As Boolean = False
	Private flag_HasChildUpdate As Boolean = False
	Private flag_HasOS As Boolean = False
#End Region

#Region " Show "
	''' <summary>
	''' The file name must be stored before FillControls, which reads it to open the archive.
	''' </summary>
	Friend Overloads Sub Show(ByVal UpdateFileName As String)
		If Not Visible Then Show()
		Me.BringToFront()
        Me.UpdateFileName = UpdateFileName

		FormReader.SetInitialFocus(TB_Description)
		FillControls()
	End Sub
#End Region

#Region " deactivate - nothing to do here ..."

	Private Sub update_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
		writeLogfile("Form 'update' deactivated.")
	End Sub

#End Region

#Region " FillControls "

	Private Sub FillControls()
		' prepare UI
		nt.Braille.Busy.start(str.busymsg_openingUpdate)

		' Held back, so START is written to the log together with the next unheld line.
		writeLogfile("START", True)
		' Empties Temp\UPDATE so that a description.xml left by an earlier file cannot be mistaken
		' for this file's.
		prepareUpdateFolder(True)

		' open update
		writeLogfile("opening Update-file '" & UpdateFileName & "'", True)
		' The flags are reset because the form is reused for each new file and they must describe
		' only the current archive.
		flag_HasUpgrade = False
		flag_HasOS = False
		flag_HasChildUpdate = False

		' unzip description file
		writeLogfile("reading content of '" & UpdateFileName & "'")
		Dim description_file As String = TempFolder & "\description.xml"
		Dim items As ArrayList
		items = nt.Tools.Zip.ZipArchive_GetItems(UpdateFileName, "Update")
		Dim item As nt.Tools.Zip.ZipArchive_Item
		For Each item In items
			' Names are lower-cased, so "Description.XML" or "APPS_UPGRADE" match whatever their
			' case in the archive.
			If item.IsFile AndAlso item.Name.ToLower = "description.xml" Then
				writeLogfile("unzipping 'description.xml'")
				nt.Tools.Zip.UnzipItem(item, description_file, "", True)
				' Polls every 100 ms until the unzip finishes, so the File.Exists check below sees
				' the finished file.
				While nt.Tools.Zip.Busy
					System.Threading.Thread.Sleep(100)
				End While
			ElseIf Not item.IsFile And item.Name.ToLower = "apps_upgrade" Then
				flag_HasUpgrade = True
			ElseIf Not item.IsFile And item.Name.ToLower = "child_update" Then
				flag_HasChildUpdate = True
			ElseIf Not item.IsFile And item.Name.ToLower = "os" Then
				flag_HasOS = True
			End If
		Next

		writeLogfile("flags: HasUpgrade=" & flag_HasUpgrade.ToString & ", HasOS=" & _
			flag_HasOS.ToString & ", HasChildUpdate=" & flag_HasChildUpdate.ToString)

		' read description if exists
		If System.IO.File.Exists(description_file) Then
			writeLogfile("reading 'description.xml'")
			Dim result As Dictionary(Of String, String) = myXml.ReadFile(description_file)
			Dim desc As String = ""
			Dim value As String = ""

			' TryGetValue leaves value as Nothing when a key is missing, which IsNullOrEmpty
			' catches, so a missing name or text is simply left out.
			result.TryGetValue("description>name", value)
			If Not String.IsNullOrEmpty(value) Then desc = value

			result.TryGetValue("description>text", value)
			If Not String.IsNullOrEmpty(value) Then desc &= "\n" & value

			' VB strings have no escapes, so this turns the two characters backslash-n from the
			' XML into real line breaks: a name "A" with text "b\nc" gives three lines A, b and c.
			desc = desc.Replace("\n", vbCrLf)
			TB_Description.Text = desc
			' A readable description.xml is all it takes to count as a valid update here.
			updateStatus(enStatus.validUpdate)

		Else
			writeLogfile("missing file 'description.xml'")
			TB_Description.Text = UpdateFileName
			updateStatus(enStatus.noValidFile)

		End If

		' UI
		nt.Braille.Busy.stop()
	End Sub

    Private status As enStatus
    Private Enum enStatus
		noValidFile
		notAllowedForThisDevice
		validUpdate
		notEnoughMemory
		preparationFailed
		powerNeeded
		readyForInstall
	End Enum

	''' <summary>
	''' Every enabled state depends only on the new status and flag_HasUpgrade. For example,
	''' preparationFailed still enables BT_Prepare so the user can retry, while only readyForInstall
	''' enables BT_UpdateNow.
	''' </summary>
	Private Sub updateStatus(ByVal newStatus As enStatus)
		status = newStatus

		TB_Description.Enabled = Not (status = enStatus.noValidFile)
		CB_RetainSettings.Enabled = (status = enStatus.validUpdate And flag_HasUpgrade)
		CB_DeleteUpdatefile.Enabled = (status = enStatus.validUpdate)
		BT_Prepare.Enabled = (status = enStatus.validUpdate Or status = enStatus.preparationFailed)
		BT_UpdateNow.Enabled = (status = enStatus.readyForInstall)

		Dim txt As String = ""
		Select Case status
			Case enStatus.validUpdate
				txt = str.status_validUpdate
				TB_Description.Focus()
				FormReader.SetDefaultButton(BT_Prepare)
			Case enStatus.noValidFile
				txt = str.status_noValidFile
				TB_Status.Focus()
				FormReader.SetDefaultButton(BT_Cancel)
			Case enStatus.notAllowedForThisDevice
				txt = str.status_updateNotAllowed
				TB_Status.Focus()
				FormReader.SetDefaultButton(BT_Cancel)
			Case enStatus.preparationFailed
				txt = str.status_preparationFailed
				TB_Status.Focus()
				FormReader.SetDefaultButton(Nothing)
			' No default-button call here, so the button set by the previous status stays the
			' default.
			Case enStatus.notEnoughMemory
				txt = str.status_notEnoughMemory
				TB_Status.Focus()
			Case enStatus.powerNeeded
				txt = str.status_powerNeeded
				TB_Status.Focus()
				FormReader.SetDefaultButton(Nothing)
				' The timer is created once and reused; because it is declared WithEvents,
				' assigning it hooks UI_Timer_Tick, which polls for power every 500 ms.
				If UI_Timer Is Nothing Then
					UI_Timer = New System.Windows.Forms.Timer
					UI_Timer.Interval = 500
				End If
				UI_Timer.Enabled = True
			Case enStatus.readyForInstall
				txt = str.status_readyForInstall
				TB_Status.Focus()
				FormReader.SetDefaultButton(BT_UpdateNow)
		End Select
		TB_Status.Text = txt
	End Sub

#End Region

#Region "prepare update"
	''' <summary>
	''' prepareUpdateFolder is called without deleteContent, so the description.xml extracted by
	''' FillControls is kept.
	''' </summary>
	Private Sub prepare()
		writeLogfile("PREPARE:")
		prepareUpdateFolder()

		' check memory
		Dim ZipSize As ULong = SetupUtils.GetUnzippedSize(UpdateFileName)
		Dim Memory As Long = nt.Tools.Memory.GetFreeDiskSpace(TempFolder)
		' About 1 MB of margin is required: with 5,000,000 unzipped bytes and 5,500,000 bytes
		' free, 6,000,000 > 5,500,000 and preparation stops at notEnoughMemory.
		If ZipSize + 1000000 > Memory Then
			updateStatus(enStatus.notEnoughMemory)
			writeLogfile("not enough memory (size=" & (CLng(ZipSize) \ 1024).ToString & "kb, avail=" & CLng(Memory \ 1024).ToString & "kb)")
			Return
		Else
			writeLogfile("memory OK (size=" & (CLng(ZipSize) \ 1024).ToString & "kb, avail=" & CLng(Memory \ 1024).ToString & "kb)")
		End If

		' update UI
		nt.Braille.Busy.startPercent(str.busymsg_unzipping, 0)

		' unpack update if necessary
		writeLogfile("unzipping " & UpdateFileName & " to \Temp\UPDATE")
		' "unzip" is the cookie handed to the progress events, and OnUnzipProgress shows their
		' percentage unchanged.
		If Not SetupUtils.Unzip(UpdateFileName, TempFolder, "unzip") Then
			' unpack failed!
			writeLogfile("unzipping failed!")
			nt.Braille.Busy.stop()
			updateStatus(enStatus.preparationFailed)
			Return
		End If

		' check crc
		nt.Braille.Busy.stop()
		' Only -1 fails here; a package without a crc32 file returns 0 and passes.
		If checkCRC("\Temp\UPDATE\Update") < 0 Then
			updateStatus(enStatus.preparationFailed)
			Return
		End If

		' copy current settings
		If flag_HasUpgrade AndAlso CB_RetainSettings.Checked Then
			' if we have an upgrade update AND the 'retainSettings'-checkbox is checked
			' => copy current user-settings
			writeLogfile("copying current USER-files to 'APPS_UPGRADE'")
			' overwrite is False, so files already in the package's User folder are kept and only
			' the missing ones are added from the device.
			copyDirectory(nt.Strings.Pathes.User, "\Temp\UPDATE\Update\APPS_UPGRADE\VarioUltra\User", False)
		End If

		' check power
		If Not checkACConnected() Then
			' if not connected to power we cannot continue now
			' a timer will check if we get power...
			updateStatus(enStatus.powerNeeded)
			Return
		End If

		' update complete!
		writeLogfile("Preparation fo files finished successful!")
		' Reached only when space, unzip, crc and power checks have all passed.
		updateStatus(enStatus.readyForInstall)
	End Sub

    ''' <summary>
    ''' Running percentage already finished by completed files; shared so that OnCrcProgress can
    ''' read it during the per-file crc calls.
    ''' </summary>
    Private Shared pct_value As Double
    ''' <summary>
    ''' The current file's share of the total bytes. With files of 300 and 700 bytes, halfway
    ''' through the second file shows 30 + 0.7 × 50 = 65%.
    ''' </summary>
    Private Shared pct_factor As Double
    ''' <summary>
    ''' checks every file contained in the crc32-file if CRC (calculated vs expected)
    ''' </summary>
    ''' <returns>-1 if crc check failed
    ''' otherwise returns number of controlled files</returns>
    ''' <remarks>no crc32-file = no error</remarks>
    Private Function checkCRC(ByVal path As String) As Integer
        Dim cnt As Integer = 0
        Dim crcFile As String = path & "\crc32"

        If Not System.IO.File.Exists(crcFile) Then
            writeLogfile("No crc-file found in '" & path & "'!")
            Return cnt ' no crc32-file == OK
        End If
        writeLogfile("checking file " & crcFile)

        Dim files As New List(Of System.IO.FileInfo)
        Dim stampedCrcs As New List(Of String)
        Dim totalLen As Long = 0

        ' read crc32-file
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(crcFile)
        While Not reader.EndOfStream
            Dim line As String = reader.ReadLine()
            If line.Trim <> "" Then
                ' Each line is "name crc" separated by a space, with the name relative to path;
                ' listed files that do not exist are skipped and neither checked nor counted.
                Dim f As String = line.Split(" ".ToCharArray)(0)
                f = path & "\" & f
                If System.IO.File.Exists(f) Then
                    Dim info As New System.IO.FileInfo(f)
                    If info.Exists Then
                        files.Add(info)
                        stampedCrcs.Add(line.Split(" ".ToCharArray)(1))
                        ' The total byte count is what each file's pct_factor is measured against.
                        totalLen += info.Length
                    End If
                End If
            End If
        End While
        reader.Close()

        ' check each file
        nt.Braille.Busy.startPercent(str.busymsg_checkCrc, 0)
        pct_value = 0
        pct_factor = 0

        For i As Integer = 0 To files.Count - 1
            Dim info As System.IO.FileInfo = files(i)
            pct_factor = CDbl(info.Length) / CDbl(totalLen)

            writeLogfile("calculating crc of " & info.FullName)
            Dim calculatedCRC As String = SetupUtils.crc(info.FullName)

            ' Leading zeros are ignored on both sides, so "0A1B" and "A1B" match.
            If calculatedCRC.TrimStart("0"c) <> stampedCrcs(i).TrimStart("0"c) Then
                writeLogfile("crc-error: calculated=" & calculatedCRC & ", expected=" & stampedCrcs(i))
                ' The first mismatch ends the check with -1; no later files are checked.
                cnt = -1
                Exit For
            End If

            cnt += 1
            writeLogfile("crc ok (" & calculatedCRC & ")")
            pct_value += 100 * pct_factor
        Next

        nt.Braille.Busy.stop()
        Return cnt
    End Function

	''' <summary>
	''' Besides returning the state, this sets powerNeeded itself, which also starts the polling
	''' timer.
	''' </summary>
	Private Function checkACConnected() As Boolean
		If Not VarioLib.Battery.CurrentState.ACConnected Then
			writeLogfile("checking power: not connected!")
			updateStatus(enStatus.powerNeeded)
			Return False
		End If
		writeLogfile("checking power: connected")
		Return True
	End Function
#End Region

	Private WithEvents UI_Timer As System.Windows.Forms.Timer
	''' <summary>
	''' The timer is only enabled in the powerNeeded case, so it moves only that state to
	''' readyForInstall and keeps polling until power is connected.
	''' </summary>
	Private Sub UI_Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UI_Timer.Tick
		If VarioLib.Battery.CurrentState.ACConnected Then
			updateStatus(enStatus.readyForInstall)
			UI_Timer.Enabled = False
		End If
	End Sub

#Region " buttons "
	Private Sub BT_Prepare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Prepare.Click
		prepare()
	End Sub

	''' <summary>
	''' Power is checked again because it can be disconnected between preparing and pressing this
	''' button.
	''' </summary>
	Private Sub BT_UpdateNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_UpdateNow.Click
		writeLogfile("Button UpdateNow pressed:")
		If Not checkACConnected() Then
			updateStatus(enStatus.powerNeeded)
		Else
			updateNow()
		End If
	End Sub

	''' <summary>
	''' Only hides the form; the files in Temp\UPDATE stay until the next FillControls empties the
	''' folder.
	''' </summary>
	Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
		writeLogfile("CANCEL")
		Me.Hide()
	End Sub
#End Region

#Region " events from SetupUtils "
	Private Sub OnUnzipProgress(ByVal percent As Integer, ByVal cookie As String)
		nt.Braille.Busy.updatePercent(percent)
	End Sub
	Private Sub OnCrcProgress(ByVal percent As Integer, ByVal cookie As String)
		' Maps a single file's 0–100 into that file's share of the overall bar, using the fields
		' that checkCRC keeps.
		nt.Braille.Busy.updatePercent(CInt(pct_value + pct_factor * percent))
	End Sub
#End Region

#End Region

#Region " update - action "
	''' <summary>
	''' Returns True only when it has started an OS restart. An embedded update in
	''' Local\EmbeddedUpdate that passes its crc check is first moved to UpdateOnStart. Anything
	''' found in UpdateOnStart is then exchanged in place.
	''' </summary>
	Friend Shared Function updateOnStart() As Boolean
		Dim child_update_path As String = "\Temp\UPDATE\UpdateOnStart"
		Dim embedded_update_path As String = nt.Strings.Pathes.Local & "\EmbeddedUpdate"

		' check if update is available:
		Select Case checkEmbeddedUpdate(embedded_update_path)
			Case 0
				' no update available => done!
			Case 1
				' update available => prepare update
				prepareUpdateFolder()
				writeLogfile("deleting folder '" & child_update_path & "'")
				' Directory.Move fails when the target exists, so the old staged folder is removed
				' first.
				deleteDir(child_update_path)
				writeLogfile("moving folder '" & embedded_update_path & "' to '" & child_update_path & "'")
                System.IO.Directory.Move(embedded_update_path, child_update_path)

                ' Current user settings are merged into the staged application folder without
                ' overwriting its files, and any failure is ignored so the update still proceeds.
                If System.IO.Directory.Exists(child_update_path & "\APPS_UPGRADE\VarioUltra") AndAlso _
                    System.IO.Directory.Exists(nt.Strings.Pathes.User) _
                    Then
                    Try
                        writeLogfile("copy settings: move VarioUltra\USER to " & child_update_path & "\APPS_UPGRADE\")
                        copyDirectory(nt.Strings.Pathes.User, child_update_path & "\APPS_UPGRADE\VarioUltra\User", False)
                    Catch ex As Exception
                    End Try
                End If
			' On a crc failure both folders are left as they are and no exchange is tried.
			Case -1
				' crc failed!
                nt.StandardDialogs.MsgBox.Show(str.err_updateFailedCrc, nt.StandardDialogs.MsgBox.enButtons.OK, nt.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                Return False
		End Select

        If System.IO.Directory.Exists(child_update_path) Then
            ' update available => NT-update first
            writeLogfile("Updating from folder '" & child_update_path & "'")
            Dim updateNT As Boolean = exchange_OS_NT(child_update_path)
            ' The staged folder is removed only when an exchange happened; otherwise it stays and
            ' is tried again the next time this runs.
            If updateNT Then deleteDir(child_update_path)
            If updateNT Then
                nt.Braille.Busy.start(str.busymsg_restartOS)

                writeLogfile("Restart OS to load new components!")
                ' Waits 5 seconds with the busy message shown before restarting.
                System.Threading.Thread.Sleep(5000)
                myTools.RestartOS()
                Return True
            Else
                writeLogfile("Nothing to do!")
            End If
        End If

        Return False
    End Function

	''' <summary>
	''' Returns 0 when there is nothing to install, 1 for an installable update and -1 for a crc
	''' failure. checkCRC is an instance method, so the shared form instance is created if needed.
	''' </summary>
	Private Shared Function checkEmbeddedUpdate(ByVal path As String) As Integer
		If Not System.IO.Directory.Exists(path) Then Return 0

		writeLogfile("Embedded Update found:")
		If SystemUpdate.frmUpdate Is Nothing Then SystemUpdate.frmUpdate = New clsUpdate

		If SystemUpdate.frmUpdate.checkCRC(path) < 0 Then Return -1

		' A folder that passes its crc but has neither the application folder nor \OS\nk.bin gives
		' 0 and is left where it is.
		If System.IO.Directory.Exists(path & "\APPS_UPGRADE\VarioUltra") Then Return 1
		If System.IO.File.Exists(path & "\OS\nk.bin") Then Return 1
		Return 0
	End Function

	''' <summary>
	''' Each part is exchanged by renaming the current copy with a timestamp suffix and then moving
	''' the new one into its place. Errors are only logged.
	''' </summary>
	Private Shared Function exchange_OS_NT(ByVal srcpath As String) As Boolean
        Dim updateOccurred As Boolean = False
        Dim timestamp As String = getTimeStamp()

		' update NT
        If System.IO.Directory.Exists(srcpath & "\APPS_UPGRADE\VarioUltra") Then
            ' The flag is set before the moves, so the result is True whenever a source exists,
            ' whether or not its moves succeed.
            updateOccurred = True
            Try
                writeLogfile("NT: renaming folder 'VarioUltra'")
                System.IO.Directory.Move(nt.Strings.Pathes.Local, nt.Strings.Pathes.Local & "_" & timestamp & "_old")
                writeLogfile("NT: moving " & srcpath & "\APPS_UPGRADE\VarioUltra to root")
                System.IO.Directory.Move(srcpath & "\APPS_UPGRADE\VarioUltra", nt.Strings.Pathes.Local)
            Catch ex As Exception
                writeLogfile("NT-update failed!")
            End Try
        End If

		' update OS
        If System.IO.File.Exists(srcpath & "\OS\nk.bin") Then
            updateOccurred = True
            Try
                writeLogfile("OS: renaming nk.bin")
                ' The current \nk.bin is kept as \nk_<timestamp>.old next to the new one.
                System.IO.File.Move("\nk.bin", "\nk_" & timestamp & ".old")
                writeLogfile("OS: moving " & srcpath & "\OS\nk.bin to root")
                System.IO.File.Move(srcpath & "\OS\nk.bin", "\nk.bin")
            Catch ex As Exception
                writeLogfile("OS-update failed!")
            End Try
        End If

        Return updateOccurred
	End Function

    ''' <summary>
    ''' Moves the whole OS and APPS_UPGRADE folders under destpath, creating it first, and returns
    ''' True if at least one move succeeded.
    ''' </summary>
    Private Shared Function move_OS_NT(ByVal srcpath As String, ByVal destpath As String) As Boolean
        Dim movedOccurred As Boolean = False

        If Not System.IO.Directory.Exists(destpath) Then
            System.IO.Directory.CreateDirectory(destpath)
        End If

        ' move OS
        If System.IO.Directory.Exists(srcpath & "\OS") Then
            Try
                writeLogfile("OS: moving \OS")
                System.IO.Directory.Move(srcpath & "\OS", destpath & "\OS")
                movedOccurred = True
            Catch ex As Exception
                writeLogfile("OS-move failed!")
            End Try
        End If

        ' move NT
        If System.IO.Directory.Exists(srcpath & "\APPS_UPGRADE") Then
            Try
                writeLogfile("NT: moving \APPS_UPGRADE")
                System.IO.Directory.Move(srcpath & "\APPS_UPGRADE", destpath & "\APPS_UPGRADE")
                movedOccurred = True
            Catch ex As Exception
                writeLogfile("NT-move failed!")
            End Try
        End If

        Return movedOccurred
    End Function

    ''' <summary>
    ''' With a child update, OS and application files are staged in UpdateOnStart and the
    ''' CHILD_UPDATE files are moved out. Without one, both are exchanged straight away. Either way
    ''' the device then restarts.
    ''' </summary>
    Private Sub updateNow()
        writeLogfile("UpdateNow:")
        prepareUpdateFolder()

        If flag_HasChildUpdate Then
            ' if we have a child-update, then:
            ' update OS and APPS_UPGRADE on start
            ' and move CHILD_UPDATE
            writeLogfile("moving OS and APPS_UPGRADE to \UpdateOnStart:")
            move_OS_NT("\Temp\UPDATE\Update", "\Temp\UPDATE\UpdateOnStart")

            ' move CHILD_UPDATE
            writeLogfile("moving CHILD_UPDATE to Flashdisk:")

            ' prepare destination folder
            Dim destFolder As String = nt.Strings.Pathes.Flashdisk & "\"
            If nt.Tools.Version.Compare_OS("1.0.43.0") < 0 Then destFolder = "\Stick\"

            ' do move files
            Dim info As System.IO.DirectoryInfo
            info = New System.IO.DirectoryInfo("\Temp\UPDATE\Update\CHILD_UPDATE")
            Dim child As System.IO.FileInfo
            For Each child In info.GetFiles
                Try
                    writeLogfile("moving '" & child.Name & "' to " & destFolder & "'")
                    ' File.Move does not overwrite, so an existing file of the same name is
                    ' deleted first.
                    If System.IO.File.Exists(destFolder & child.Name) Then
                        System.IO.File.Delete(destFolder & child.Name)
                    End If
                    System.IO.File.Move(child.FullName, destFolder & child.Name)
                Catch ex As Exception
                    writeLogfile("moving failed!")
                End Try
            Next child
        Else
            ' if we DO NOT have a child-update, then:
            ' exchange OS and APPS_UPGRADE NOW !!!
            exchange_OS_NT("\Temp\UPDATE\Update")
        End If

        ' delete Updatefile if wanted
        If CB_DeleteUpdatefile.Checked Then
            Try
                writeLogfile("deleting '" & UpdateFileName & "'")
                System.IO.File.Delete(UpdateFileName)
            Catch ex As Exception
                writeLogfile("deleting '" & UpdateFileName & "' failed!")
            End Try
        End If

        ' restart to complete update...
        If flag_HasChildUpdate Then
            nt.Braille.Busy.start(str.busymsg_startDeviceUpdate)
            writeLogfile("Start 'DeviceUpdate' (2 restarts)!")
            System.Threading.Thread.Sleep(5000)
            myTools.StartUpdate()
        Else
            nt.Braille.Busy.start(str.busymsg_restartOS)
            writeLogfile("Restart OS to load new components!")
            System.Threading.Thread.Sleep(5000)
            myTools.RestartOS()
        End If
    End Sub

#End Region

#Region " tools "

	''' <summary>
	''' Each call formats one line into a shared static buffer; only a call with holdBack False
	''' appends the whole buffer to the log file and clears it. The lock keeps lines from several
	''' threads in order. Any error is swallowed before the Clear, so the buffered lines are kept
	''' and written again on the next flush.
	''' </summary>
	Friend Shared Sub writeLogfile(ByVal msg As String, Optional ByVal holdBack As Boolean = False)
		Static syncObject As New Object
        Static holdBackList As New ArrayList
        ' Empty messages are dropped and buffer nothing.
        If String.IsNullOrEmpty(msg) Then Exit Sub
		Try
			SyncLock syncObject
                Dim now As Date = VarioLib.Clock.LocalTime
                Dim th As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
                Dim text As String = now.ToString("dd.MM.yyyy HH:mm:ss")
                ' The thread id is written in hex, e.g. thread 26 appears as "(1A)" after the
                ' "dd.MM.yyyy HH:mm:ss" time.
                text &= " (" & Hex(th) & ")"
				text &= " " & msg & vbCrLf
                holdBackList.Add(text)

                If Not holdBack Then
                    ' FileMode.Append creates the log file when it does not exist yet.
                    Dim sw As New System.IO.FileStream(logFileName, System.IO.FileMode.Append)
                    Dim w As New System.IO.StreamWriter(sw, System.Text.Encoding.Default)

                    Dim s As String
                    For Each s In holdBackList
                        w.Write(s.ToCharArray)
                    Next

                    w.Close()
                    sw.Close()

                    holdBackList.Clear()
                End If
			End SyncLock
		Catch ex As Exception
		End Try
	End Sub

	Private Shared Function getTimeStamp() As String
        ' The format has no spaces or colons, so it can be used in file and folder names.
        Return nt.DateTime.GetLocalTime.ToString("yyyy_MM_dd_HH_mm_ss")
	End Function

	''' <summary>
	''' Creates the Temp folder and Temp\UPDATE when they are missing; only with deleteContent True
	''' is the content of Temp\UPDATE removed, and the folder itself is kept.
	''' </summary>
	Private Shared Sub prepareUpdateFolder(Optional ByVal deleteContent As Boolean = False)
		' check if we have to create a Temp-Folder:
		If Not System.IO.Directory.Exists(nt.Strings.Pathes.Temp) Then
            ' Held back, so it is written together with the next unheld log line.
            writeLogfile("creating Temp-folder", True)
			System.IO.Directory.CreateDirectory(nt.Strings.Pathes.Temp)
		End If

		' check if we have to create a UPDATE-Folder:
		If Not System.IO.Directory.Exists(TempFolder) Then
			System.IO.Directory.CreateDirectory(TempFolder)
			writeLogfile("created Temp\UPDATE-folder")
		End If

		' if requested, we have to delete the content of the Temp\UPDATE-folder
		If deleteContent Then
            Dim dir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(TempFolder)
            Dim cnt As Integer = 0
            deleteDirContent(dir, cnt)
            If cnt > 0 Then writeLogfile("deleted content of Temp\UPDATE")
		End If
    End Sub

    ''' <summary>
    ''' Deletes files first, then empties and removes each subfolder recursively. Failures are
    ''' ignored, and cnt counts only successful deletions: two files plus a subfolder holding one
    ''' file gives 4.
    ''' </summary>
    Private Shared Sub deleteDirContent(ByVal dir As System.IO.DirectoryInfo, ByRef cnt As Integer)
        If dir.Exists() Then
            ' delete files
            Dim i As System.IO.FileInfo
            Dim i_files As System.IO.FileInfo() = dir.GetFiles
            For Each i In i_files
                Try
                    i.Delete()
                    cnt = cnt + 1
                Catch ex As Exception
                End Try
            Next

            ' delete subdirs
            Dim f As System.IO.DirectoryInfo
            Dim f_subdirs As System.IO.DirectoryInfo() = dir.GetDirectories
            For Each f In f_subdirs
                deleteDirContent(f, cnt)
                Try
                    f.Delete()
                    cnt = cnt + 1
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empties the folder and then removes it; any error is ignored and leaves what could not be
    ''' deleted.
    ''' </summary>
    Friend Shared Sub deleteDir(ByVal path As String)
        Dim dir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
        If dir.Exists Then
            Try
                Dim cnt As Integer = 0
                deleteDirContent(dir, cnt)
                dir.Delete()
            Catch ex As Exception
            End Try
        End If
    End Sub

	''' <summary>
	''' Returns False when the source does not exist or an error is thrown; creates the destination
	''' when needed and hands the copy to copyDir.
	''' </summary>
	Private Shared Function copyDirectory(ByVal src As String, ByVal dest As String, ByVal overwrite As Boolean) As Boolean
		Try
			Dim dirSource As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(src)
			Dim dirDest As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(dest)

			If Not dirSource.Exists Then Return False
			If Not dirDest.Exists Then dirDest.Create()
			Return copyDir(dirSource, dirDest, overwrite)
		Catch ex As Exception
			Return False
		End Try
	End Function
	''' <summary>
	''' srcPath holds the target path in dst. With overwrite False existing files are skipped;
	''' otherwise they are replaced. Per-file errors are ignored, and subfolders are created and
	''' copied recursively.
	''' </summary>
	Private Shared Function copyDir(ByVal src As System.IO.DirectoryInfo, ByVal dst As System.IO.DirectoryInfo, ByVal overwrite As Boolean) As Boolean
		Dim file As System.IO.FileInfo
		For Each file In src.GetFiles
			Try
				Dim srcPath As String = dst.FullName & "\" & file.Name
				If Not overwrite AndAlso System.IO.File.Exists(srcPath) Then Continue For
				file.CopyTo(srcPath, True)
			Catch ex As Exception
			End Try
		Next

		Dim d, sd As System.IO.DirectoryInfo
		For Each sd In src.GetDirectories
			d = New System.IO.DirectoryInfo(dst.FullName & "\" & sd.Name)
			If Not d.Exists Then d.Create()
			copyDir(sd, d, overwrite)
		Next
	End Function

#End Region

End Class
