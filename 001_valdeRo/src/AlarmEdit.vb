' Edits one alarm record in a form that reports its result through a callback instead of a modal
' return value. Show copies the record's fields into the controls. OK validates the controls and
' writes them back only when every check passes, then the callback gets the result and the form
' hides. A failed check yields a numeric code that picks both the message text and the control
' that gets focus once the message box closes. A flag stops the vibration motor from test-running
' while code changes the pattern list, and the sound-file picker plays each newly highlighted
' file.
Imports nt.Controls
Imports nt.Tools
Imports nt.StandardDialogs
Imports System.IO

Public Class AlarmEdit

  ''' <summary>
  ''' Holds the error texts. The values here are defaults, and MyNew passes this object to
  ''' LocalizeStrings together with Timers.xml.
  ''' </summary>
  Private Class AlarmEdit_Strings
    Public err_InvalidName As String = "name is missing!"
    Public err_InvalidTime As String = "invalid time!"
    Public err_InvalidDaysOfWeek As String = "mark at least one weekday!"
    Public err_InvalidSoundfile As String = "invalid soundfile!"
    Public err_InvalidVolume As String = "volume must be 0..100!"
  End Class
  Private str As AlarmEdit_Strings

  Private AlarmData As clsAlarmData
  Public Delegate Sub AlarmEditDone(ByVal DlgResult As System.Windows.Forms.DialogResult)
  ''' <summary>
  ''' Set by Show. DoExit calls it with OK or Cancel before hiding, and if Nothing was passed the
  ''' caller gets no notification.
  ''' </summary>
  Private callback_fn As AlarmEditDone

  ''' <summary>
  ''' True while code sets LB_Vibration, so LB_Vibration_SelectedIndexChanged runs the motor only
  ''' for selections made by the user.
  ''' </summary>
  Private flag_suppress_motor As Boolean = False

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    MyNew()
  End Sub

  Private WithEvents FormReader As nt.FormReader
  Private WithEvents OpenFile As OpenFileDlg

  ''' <summary>
  ''' Called from the constructor after InitializeComponent, because it uses the designer-created
  ''' controls.
  ''' </summary>
  Private Sub MyNew()
    str = New AlarmEdit_Strings

    ' FormReader
    FormReader = New nt.FormReader(Me, True)

    Dim fr As nt.FormReader = FormReader
    fr.LocalizeControls("Timers.xml", Nothing)

    fr.SetDefaultButton(BT_OK)
    fr.SetCancelButton(BT_Cancel)

    fr.LocalizeStrings(str, "Timers.xml", "")

    fr = Nothing

    ' dialogs
    OpenFile = New OpenFileDlg

    ' fill LB_Vibration
    Dim ss As List(Of String) = Motor.AlarmNames()
    Dim s As String
    ' Keeps any selection event raised while the list is loaded from running the motor.
    flag_suppress_motor = True
    With LB_Vibration
      .SuspendLayout()
      .Items.Clear()
      For Each s In ss
        .Items.Add(s)
      Next
      .ResumeLayout()
    End With
    flag_suppress_motor = False
  End Sub

  ' startup
  Public Overloads Sub Show(ByVal AlarmData As clsAlarmData, ByVal callback_fn As AlarmEditDone)
    With Me
      .AlarmData = AlarmData
      .callback_fn = callback_fn
      ' Controls are filled before the form is shown. UpdateVisibility is called explicitly
      ' because CheckStateChanged does not fire when a checkbox keeps its previous state.
      .fill_lines()
      .Show()
      UpdateVisibility()
      .Focus()

      With .CB_Active
        .Focus()
      End With
    End With
  End Sub

#Region "internal reading/writing routines"

  ' fills the edit-lines
  Private Sub fill_lines()
    ' Requires AlarmData to be set, which Show does first.
    With AlarmData
      CB_Active.Checked = .Active
      TB_Name.Text = .Name
      TB_Time.Text = nt.DateTime.Time2HMStr(.mytime)

      ' Each weekday is one bit of daymask; a mask holding only the Mo and Fr bits checks exactly
      ' those two boxes.
      CB_Su.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Su) <> 0
      CB_Mo.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Mo) <> 0
      CB_Tu.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Tu) <> 0
      CB_We.Checked = (.daymask And clsAlarmData.enDaysOfWeek.We) <> 0
      CB_Th.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Th) <> 0
      CB_Fr.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Fr) <> 0
      CB_Sa.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Sa) <> 0
      CB_SoundOn.Checked = .SoundOn

      TB_SoundFile.Text = .SoundFile

      CB_Vibration.Checked = .VibrationOn
      ' VibrationType values at or above the item count fall back to pattern 0; with 3 patterns, a
      ' value of 5 selects index 0. Negative values pass the test: -1 clears the selection, and
      ' lower values throw, which the Catch ignores so the selection stays as it was.
      Dim alarm_pattern As Integer = 0
      If LB_Vibration.Items.Count > .VibrationType Then
        alarm_pattern = .VibrationType
      End If
      flag_suppress_motor = True
      Try
        LB_Vibration.SelectedIndex = alarm_pattern
      Catch ex As Exception
      End Try
      flag_suppress_motor = False

    End With
  End Sub

  ' checks if the values in the edit-lines are valid
  ' writes data to AlarmData when ok
  Private Function read_lines() As Integer
    ' check name
    If TB_Name.Text = "" Then
      ' Returns 1 name, 2 time, 3 weekdays, 4 sound file, or 0 on success. Checks run in that
      ' order and return before any write, so AlarmData stays unchanged when validation fails.
      Return 1
    End If

    ' check time
    Dim b As Boolean
    ' Str2Time reports through b whether the text parsed.
    Dim newtime As Date = nt.DateTime.Str2Time(TB_Time.Text, b)
    If Not b Then
      Return 2
    End If

    ' check DaysOfWeek
    Dim newdaymask As clsAlarmData.enDaysOfWeek = clsAlarmData.enDaysOfWeek.none
    If CB_Su.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Su
    End If
    If CB_Mo.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Mo
    End If
    If CB_Tu.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Tu
    End If
    If CB_We.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.We
    End If
    If CB_Th.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Th
    End If
    If CB_Fr.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Fr
    End If
    If CB_Sa.Checked Then
      newdaymask = newdaymask Or clsAlarmData.enDaysOfWeek.Sa
    End If
    ' none is the empty mask, so at least one weekday box must be checked.
    If newdaymask = clsAlarmData.enDaysOfWeek.none Then
      Return 3
    End If

    ' check SoundFile
    Dim newsoundfile As String = TB_SoundFile.Text
    Dim newsoundext As String = Nothing
    newsoundext = nt.Strings.Pathes.get_ext(newsoundfile).ToLower
    ' With sound on, the file must exist and have a wav or mp3 extension. The extension
    ' is compared in lower case, so "Ring.WAV" gives "wav" and passes.
    If CB_SoundOn.Checked AndAlso (Not File.Exists(newsoundfile) OrElse _
        (newsoundext <> "wav" AndAlso newsoundext <> "mp3")) Then
      ' With sound off, any text, including an empty one, is accepted and stored.
      Return 4
    End If

    ' No control edits the volume, so the stored value is written back as it was.
    Dim newsoundvolume As Integer = AlarmData.SoundVolume

    ' now we can write the new values from the edit-lines to AlarmData
    With AlarmData
      .Active = CB_Active.Checked
      .Name = TB_Name.Text
      .mytime = newtime
      .daymask = newdaymask
      .SoundOn = CB_SoundOn.Checked
      .SoundFile = newsoundfile
      .SoundVolume = newsoundvolume
      .VibrationOn = CB_Vibration.Checked
      .VibrationType = LB_Vibration.SelectedIndex
    End With
    Return 0
  End Function

#End Region

#Region "internal GUI-interaction"

  Private Sub DoSaveAndExit()
    ' Any nonzero code keeps the form open and shows the matching message.
    Dim result As Integer = read_lines()
    Select Case result
      Case 0
        DoExit(DialogResult.OK)
      Case Else
        ShowMB(result)
    End Select
  End Sub

  ''' <summary>
  ''' The callback runs before the form hides. On OK, AlarmData already holds the edited values when
  ''' it runs.
  ''' </summary>
  Private Sub DoExit(ByVal result As DialogResult)
    If callback_fn IsNot Nothing Then
      callback_fn(result)
    End If
    MyBase.Hide()
  End Sub

#End Region

#Region "errors and messageboxes"

  ' shows error-messages
  Private MB_type As Integer ' 0-no error
  Private Sub ShowMB(ByVal type As Integer)
    Dim msg As String = ""
    ' Saved because the focus choice happens later, in MB_done, which receives only the button
    ' result.
    MB_type = type
    Select Case type
      Case 1
        msg = str.err_InvalidName
      Case 2 : msg = str.err_InvalidTime
      Case 3 : msg = str.err_InvalidDaysOfWeek
      Case 4 : msg = str.err_InvalidSoundfile
      Case 5 : msg = str.err_InvalidVolume
    End Select
    nt.StandardDialogs.MsgBox.Show(msg, nt.StandardDialogs.MsgBox.enButtons.OK, _
                nt.StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                AddressOf MB_done)
  End Sub

  ' if error: move focus to invalid field
  Private Sub MB_done(ByVal result As DialogResult)
    Select Case MB_type
      Case 1
        TB_Name.Focus()
      Case 2
        TB_Time.Focus()
      Case 3
        ' CB_Su stands in for the whole row of weekday boxes.
        CB_Su.Focus()
      Case 4
        TB_SoundFile.Focus()
    End Select
  End Sub

#Region "FileList"

  ' playback-control for filelist
  Private Sub On_FileListSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    ' Static, so the last played path survives between calls, and a repeated event for the same
    ' file (compared case-insensitively) does not replay it.
    Static Lasted As String = ""
    Try
      ' Any failure, such as reading isFolder with no item selected, is swallowed.
      Dim L As System.Windows.Forms.ListBox = CType(sender, System.Windows.Forms.ListBox)
      Dim fp As nt.FormReader.clsFileListBox.clsFileProps = CType(L.SelectedItem, _
                  nt.FormReader.clsFileListBox.clsFileProps)
      If Not fp.isFolder Then
        If fp.fi.FullName.ToLower <> Lasted.ToLower Then
          nt.Audio.play_wav_or_mp3(fp.fi.FullName, False)
          Lasted = fp.fi.FullName
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' An empty name selects the first entry and returns False. Otherwise items are matched on name,
  ''' ignoring case, so "ring.wav" finds "Ring.WAV".
  ''' </summary>
  Private Function SelectItem(ByVal FileList As System.Windows.Forms.ListBox, _
                  ByVal filename As String) As Boolean
    ' returns: if file is included in filelist

    Try
      If filename = "" Then
        If FileList.Items.Count > 0 Then
          FileList.SelectedIndex = 0
        End If
        Return False
      End If
      For Each item As nt.FormReader.clsFileListBox.clsFileProps In FileList.Items
        If item.name.ToLower = filename.ToLower Then
          FileList.SelectedItem = item
          Return True
        End If
      Next
    Catch ex As Exception
      Return False
    End Try

    Return False
  End Function

#End Region

  ' handles the user-inputs
  Private Sub BtOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
    DoSaveAndExit()
  End Sub

  Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
    DoExit(DialogResult.Cancel)
  End Sub

  Private Sub BT_SoundFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_SoundFile.Click
    With OpenFile
      .Directory = nt.Strings.Pathes.Beep
      .SetShownButtons(OpenFileDlg.enShownButtons.Default, OpenFileDlg.enButton.Shown2, "")
      .FileFilter.FileSearchPattern = "*.wav,*.mp3"
      .FileFilter.ShowInternalFiles = True
      ' Refreshed before SelectItem so the search runs against the current folder contents.
      .RefreshFileList(True)

      ' Only the file name is compared, because list items are matched by name within the Beep
      ' folder.
      Dim filename As String = Path.GetFileName(TB_SoundFile.Text)
      SelectItem(.FileList, filename)

      ' Removing before adding keeps repeated clicks from attaching the handler more than once. On
      ' the first click, the preselection above runs before the handler exists, so it plays
      ' nothing.
      RemoveHandler .FileList.SelectedIndexChanged, AddressOf On_FileListSelectionChanged
      AddHandler .FileList.SelectedIndexChanged, AddressOf On_FileListSelectionChanged

      .Show()
    End With
  End Sub

  Private Sub OpenFile_done(ByVal result As OpenFileDlg.enButton, _
                            ByVal fullname As String) Handles OpenFile.done
    Select Case result
      ' Only Shown2, the button set up in SetShownButtons, takes the file; any other result leaves
      ' the text box unchanged.
      Case OpenFileDlg.enButton.Shown2
        TB_SoundFile.Text = fullname
    End Select
  End Sub

  Private Sub CB_SoundOn_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_SoundOn.CheckStateChanged
    UpdateVisibility()
  End Sub
  Private Sub CB_Vibration_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Vibration.CheckStateChanged
    UpdateVisibility()
  End Sub
  ''' <summary>
  ''' Disabled controls keep their values, and read_lines still saves them.
  ''' </summary>
  Private Sub UpdateVisibility()
    TB_SoundFile.Enabled = CB_SoundOn.Checked
    BT_SoundFile.Enabled = CB_SoundOn.Checked
    LB_Vibration.Enabled = CB_Vibration.Checked
  End Sub

  Private Sub LB_Vibration_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LB_Vibration.SelectedIndexChanged
    If Not flag_suppress_motor Then
      ' The list index serves as the pattern number, so the list order must match the order from
      ' Motor.AlarmNames.
      Motor.Run(Motor.AlarmPattern(LB_Vibration.SelectedIndex))
    End If
  End Sub

#End Region

End Class
