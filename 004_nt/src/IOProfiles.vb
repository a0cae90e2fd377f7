' Manages eight numbered slots of saved input/output settings: braille tables, keyboard layout,
' grade 2 default codes and editor contraction options. The list box mirrors
' IOProfileSettings.List, which Load fills from the user XML file when the form is constructed.
' Save, rename and delete change an entry in that list, write all eight slots back through Save,
' then rebuild the list box. Dialog answers arrive through callbacks passed to MsgBox.Show and
' InputBox.Show, so each action is split into a click handler and a completion handler that
' re-reads the selected index. Applying a profile pushes its values into the live settings in a
' fixed order: grade 2 codes, editor translator, braille tables, then keyboard.
Imports nt.StandardDialogs
Imports nt.BrailleCoding
Imports System.IO


Public Class IOProfiles

#Region " variables "

    ''' <summary>
    ''' One file holds every slot; each slot is read and written under its own section, "Profile_1"
    ''' to "Profile_8".
    ''' </summary>
    Private Shared XML_File As String = "IOProfiles.xml"
    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Shared because the IOProfileSettings constructor reads DefaultProfileName from it, so it
    ''' must be assigned before any non-empty profile is built.
    ''' </summary>
    Private Shared ProfileStrings As IOProfiles_Strings
#End Region

#Region " public sub new for initialisation "
    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub
#End Region

#Region " my own initializations "
    ''' <summary>
    ''' ProfileStrings is created before IOProfileSettings.Load, because Load builds profiles whose
    ''' constructor may read DefaultProfileName.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.SetDefaultButton(BT_Use)
        FormReader.SetCancelButton(BT_Cancel)
        ProfileStrings = New IOProfiles_Strings
        FormReader.LocalizeStrings(ProfileStrings, "MainMenu.xml", "")
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        IOProfileSettings.Load()
    End Sub
#End Region

#Region " public sub show to initialize the form "
    ''' <summary>
    ''' Each time the form is shown, the list is rebuilt with reset so the first slot is selected;
    ''' buttons are enabled after the base Show and before focus goes to the list.
    ''' </summary>
    Friend Shadows Sub Show()
        UpdateList(True)
        MyBase.Show()
        UpdateVisibility()
        Me.FormReader.SetInitialFocus(LB_Profiles)
    End Sub

#End Region

#Region " listbox handling: selection changed "
    Private Sub LB_Profiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Profiles.SelectedIndexChanged
        UpdateVisibility()
    End Sub
#End Region

#Region " use profile "

    Private Sub BT_Use_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Use.Click
        ' The list index is 0-based while the public UseProfile expects a 1-based number, so the
        ' third row passes 3.
        UseProfile(LB_Profiles.SelectedIndex + 1)
        Me.Hide()
    End Sub

#End Region

#Region " save profile "

    Private Sub BT_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Save.Click
        Dim index As Integer = LB_Profiles.SelectedIndex
        ' Overwriting a used slot asks first; an empty slot goes straight to DoSave as if Yes had
        ' been answered.
        If index >= 0 Then
            If (Not IOProfileSettings.List(index).Empty) Then
                MsgBox.Show(ProfileStrings.AskOverwrite, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf DoSave)
            Else
                DoSave(Windows.Forms.DialogResult.Yes)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a fresh non-empty profile for the same slot, which captures the current live
    ''' settings. It is handed to InputBox as the cookie so the completion handler receives it, with
    ''' the name prefilled from the old slot or from the default name.
    ''' </summary>
    Private Sub DoSave(ByVal result As DialogResult)
        If (result <> Windows.Forms.DialogResult.Yes) Then
            LB_Profiles.Focus()
            Exit Sub
        End If
        Dim index As Integer = LB_Profiles.SelectedIndex
        If index >= 0 Then
            Dim p As IOProfileSettings = IOProfileSettings.List(index)
            Dim profile As New IOProfileSettings(index + 1, False)
            Dim name As String = p.Name
            If p.Empty Then name = ProfileStrings.DefaultProfileName
            InputBox.Show(ProfileStrings.NameOfProfile, name, False, AddressOf SaveInputbox_done, profile)
        End If
    End Sub
    ''' <summary>
    ''' Only on OK is the snapshot stored, at Number - 1, so profile 4 replaces List(3); on cancel
    ''' the slot keeps its old contents.
    ''' </summary>
    Private Sub SaveInputbox_done(ByVal result As System.Windows.Forms.DialogResult, ByVal input As System.String, ByRef cookie As System.Object)
        If result = Windows.Forms.DialogResult.OK Then
            Dim P As IOProfileSettings = CType(cookie, IOProfileSettings)
            P.Name = input
            IOProfileSettings.List(P.Number - 1) = P
            IOProfileSettings.Save()
            UpdateList()
        End If
        LB_Profiles.Focus()
    End Sub

#End Region

#Region " rename profile "

    ''' <summary>
    ''' Rename passes the object already in the list, so only its name changes and its stored
    ''' settings stay as they were.
    ''' </summary>
    Private Sub BT_Rename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Rename.Click
        Dim index As Integer = LB_Profiles.SelectedIndex
        If index >= 0 Then
            Dim P As IOProfileSettings = IOProfileSettings.List(index)
            InputBox.Show(ProfileStrings.NameOfProfile, P.Name, False, AddressOf RenameInputbox_done, P)
        End If
    End Sub
    Private Sub RenameInputbox_done(ByVal result As System.Windows.Forms.DialogResult, ByVal input As System.String, ByRef cookie As System.Object)
        If result = Windows.Forms.DialogResult.OK Then
            Dim P As IOProfileSettings = CType(cookie, IOProfileSettings)
            P.Name = input
            IOProfileSettings.Save()
            UpdateList()
        End If
        LB_Profiles.Focus()
    End Sub

#End Region

#Region " delete profile "

    Private Sub BT_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Delete.Click
        Dim index As Integer = LB_Profiles.SelectedIndex
        If index >= 0 Then
            ' The "_X_" placeholder in the localized text is replaced by the profile name.
            Dim message As String = ProfileStrings.AskDeleteProfile_X_.Replace("_X_", IOProfileSettings.List(index).Name)
            MsgBox.Show(message, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf DoDelete)
        End If
    End Sub
    ''' <summary>
    ''' The slot is replaced by an empty profile with the same number rather than removed, so the
    ''' list keeps the eight entries that Save requires.
    ''' </summary>
    Private Sub DoDelete(ByVal result As DialogResult)
        If result = Windows.Forms.DialogResult.Yes Then
            Dim index As Integer = LB_Profiles.SelectedIndex
            If index >= 0 Then
                ' empty profile
                IOProfileSettings.List(index) = New IOProfileSettings(index + 1, True)
                IOProfileSettings.Save()
                UpdateList()
            End If
        End If
        LB_Profiles.Focus()
    End Sub

#End Region

#Region " cancel "

    Private Sub Bt_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

#End Region

#Region " public use profile "

    ''' <summary>
    ''' Accepts numbers 1 to 8 only; any other number returns False without touching settings.
    ''' Returns True only when the profile had content and was applied, after showing a hint with
    ''' its name.
    ''' </summary>
    Friend Function UseProfile(ByVal number As Integer) As Boolean
        If (number < 1 OrElse number > 8) Then Return False
        Dim p As IOProfileSettings = IOProfileSettings.List(number - 1)
        ' Overload resolution on the IOProfileSettings argument calls the private UseProfile that
        ' applies the values.
        If (UseProfile(p)) Then
            Dim message As String = ProfileStrings.Msg_Profile_X_HasBeenLoaded.Replace("_X_", p.Name)
            MsgBox.ShowMessage(message, MsgBox.enMessageType.hint)
            Return True
        End If
        Return False
    End Function
#End Region

#Region " private sub updatelist "
    ''' <summary>
    ''' The items are the profile objects themselves, so each row shows IOProfileSettings.ToString.
    ''' The previous selection is kept unless reset is set or nothing was selected.
    ''' </summary>
    Private Sub UpdateList(Optional ByVal reset As Boolean = False)
        Dim lastindex As Integer = LB_Profiles.SelectedIndex
        If (lastindex < 0 Or reset) Then lastindex = 0
        With LB_Profiles
            .BeginUpdate()
            .Items.Clear()
            For Each p As IOProfileSettings In IOProfileSettings.List
                .Items.Add(p)
            Next
            ' Errors from setting the selection are caught and ignored, so rebuilding the list
            ' still reaches EndUpdate.
            Try
                .SelectedIndex = lastindex
            Catch ex As Exception
            End Try
            .EndUpdate()
        End With
    End Sub
#End Region

#Region " private sub update visibility "
    ''' <summary>
    ''' Save stays enabled for an empty slot because saving captures the current settings. Use,
    ''' rename and delete need a slot with content. With no selection, every button is disabled.
    ''' </summary>
    Private Sub UpdateVisibility()
        Dim index As Integer = LB_Profiles.SelectedIndex
        If (index >= 0) Then
            Dim p As IOProfileSettings = IOProfileSettings.List(index)
            BT_Use.Enabled = Not p.Empty
            BT_Save.Enabled = True
            BT_Rename.Enabled = Not p.Empty
            BT_Delete.Enabled = Not p.Empty
        Else
            BT_Use.Enabled = False
            BT_Save.Enabled = False
            BT_Rename.Enabled = False
            BT_Delete.Enabled = False
        End If
    End Sub
#End Region

#Region " private function usp profile "
    ''' <summary>
    ''' An empty profile returns False and changes nothing. Each braille table is taken over only if
    ''' its file exists in the braille folder; otherwise the current table stays.
    ''' </summary>
    Private Function UseProfile(ByVal p As IOProfileSettings) As Boolean
        If (p.Empty) Then Return False
        ' first Grade2
        SetGrade2(p)


        'if neccessary: setting wordprocessor specific grade2 settings
        SetWPGrade2(p)

        ' second Braille
        Dim BT As String = p.BrailleTableB2U
        If IO.File.Exists(Strings.Pathes.Braille & "\" & BT) Then
            Braille.BrailleSettings.BrailleTableB2U = BT
        End If
        BT = p.BrailleTableU2B
        If IO.File.Exists(Strings.Pathes.Braille & "\" & BT) Then
            Braille.BrailleSettings.BrailleTableU2B = BT
        End If
        ' Braille data is saved and the tables reloaded only after both table names are set; menu
        ' shortcuts are then refreshed.
        Braille.SaveUserData()
        Braille.UpdateTables(True)
        nt.FormReader.UpdateMenuShortcuts()
        ' last keyboard
        Keyboard.settings.Layout = p.KeyboardLayout
        Keyboard.SetKeyboardLayout(p.KeyboardLayout)

        nt.FormReader.WriteUserData(Keyboard.settings, "Pronto.xml", "")


        Return True
    End Function
    ''' <summary>
    ''' Each default code set gets the profile's stored XML setting through SetAndBackup, and the
    ''' code-related flags are saved with DefaultBrailleCodes.
    ''' </summary>
    Private Sub SetGrade2(ByVal p As IOProfileSettings)
        ' first Grade2
        Braille.BrailleSettings.MasterswitchComputerbraille = p.MasterswitchComputerbraille
        Braille.SaveUserData()
        BrailleServices.ReadingDefaultCodes.SetAndBackup(p.ReadingDefaultCodes)
        BrailleServices.WritingDefaultCodes.SetAndBackup(p.WritingDefaultCodes)
        BrailleServices.TechnicalReadingDefaultCodes.SetAndBackup(p.TechnicalReadingDefaultCodes)
        BrailleServices.TechnicalWritingDefaultCodes.SetAndBackup(p.TechnicalWritingDefaultCodes)
        DefaultBrailleCodes.settings.SetReadingCodeInitiallyForEditing = p.SetReadingCodeInitiallyForEditing
        DefaultBrailleCodes.settings.G0Warning = p.G0Warning
        DefaultBrailleCodes.settings.save()
    End Sub


    ''' <summary>
    ''' The translator is selected after the editor settings are saved, using the value just copied
    ''' from the profile.
    ''' </summary>
    Private Sub SetWPGrade2(ByVal p As IOProfileSettings)
        EditorSettings.Translator = p.Ed_Translator
        EditorSettings.ReadContracted = p.Ed_ReadContracted
        EditorSettings.TypeContracted = p.Ed_TypeContracted
        Editor.settings.save()
        clsGrade2Translator.SelectTranslator(EditorSettings.Translator)

    End Sub


#End Region

#Region "inner class iprofilesettings"

    ''' <summary>
    ''' stores settings from chapter braille, grade 2, keyboard and editor
    ''' 8 profiles are possible
    ''' </summary>
    Friend Class IOProfileSettings
#Region " members "

        ' items with default values
        Public Shared List As New List(Of IOProfileSettings)
        Public Name As String = ""

        ''' <summary>
        ''' The 1-based slot number; SaveInputbox_done uses Number - 1 as the list position.
        ''' </summary>
        Public ReadOnly Number As Integer
        ''' <summary>
        ''' Set only in the constructor. An empty slot cannot be used, renamed or deleted, and shows
        ''' a trailing "-" in the list.
        ''' </summary>
        Public ReadOnly Empty As Boolean

        Public BrailleTableU2B As String = ""
        Public BrailleTableB2U As String = ""
        Public KeyboardLayout As String = ""

        Public MasterswitchComputerbraille As Boolean = False
        Public ReadingDefaultCodes As String = ""
        Public WritingDefaultCodes As String = ""
        Public TechnicalReadingDefaultCodes As String = ""
        Public TechnicalWritingDefaultCodes As String = ""
        Public SetReadingCodeInitiallyForEditing As Boolean = True
        Public G0Warning As Boolean = True

        ' extended
        Public Ed_TypeContracted As Boolean = False
        Public Ed_ReadContracted As Boolean = False
        Public Ed_Translator As String = ""

#End Region


#Region " public shared save & load "
        ''' <summary>
        ''' Writes nothing unless the list holds exactly eight profiles; slot i goes to section
        ''' "Profile_i".
        ''' </summary>
        Public Shared Sub Save()
            If List.Count <> 8 Then Exit Sub
            For i As Integer = 1 To 8
                nt.FormReader.WriteUserData(List(i - 1), XML_File, "Profile_" & i.ToString)
            Next
        End Sub
        ''' <summary>
        ''' Clearing first keeps repeated loads from growing the list beyond eight entries.
        ''' </summary>
        Public Shared Sub Load()
            List.Clear()
            For i As Integer = 1 To 8
                ' Each slot starts as a profile carrying its 1-based number (empty unless a name is
                ' stored), and the stored values are then read into it.
                Dim p As New IOProfileSettings(i, clsXMLCfgFile.GetUserXmlFile(XML_File).GetConfigInfoStr("Profile_" & i.ToString, "Name", "") = "")
                nt.FormReader.ReadUserData(p, XML_File, "Profile_" & i.ToString)
                List.Add(p)
            Next
        End Sub
#End Region

#Region " public constructor "
        ''' <summary>
        ''' A non-empty profile snapshots every current live setting, with the default name. An
        ''' empty one keeps the field defaults shown above.
        ''' </summary>
        Public Sub New(ByVal profileNumber As Integer, Optional ByVal isEmpty As Boolean = False)
            Me.Number = profileNumber
            Me.Empty = isEmpty
            If isEmpty Then Exit Sub
            Name = ProfileStrings.DefaultProfileName
            BrailleTableU2B = Braille.BrailleSettings.BrailleTableU2B
            BrailleTableB2U = Braille.BrailleSettings.BrailleTableB2U
            KeyboardLayout = Keyboard.settings.Layout
            MasterswitchComputerbraille = Braille.BrailleSettings.MasterswitchComputerbraille
            ReadingDefaultCodes = BrailleServices.ReadingDefaultCodes.XMLSetting
            WritingDefaultCodes = BrailleServices.WritingDefaultCodes.XMLSetting
            TechnicalReadingDefaultCodes = BrailleServices.TechnicalReadingDefaultCodes.XMLSetting
            TechnicalWritingDefaultCodes = BrailleServices.TechnicalWritingDefaultCodes.XMLSetting
            SetReadingCodeInitiallyForEditing = DefaultBrailleCodes.settings.SetReadingCodeInitiallyForEditing
            G0Warning = DefaultBrailleCodes.settings.G0Warning
            Ed_TypeContracted = EditorSettings.TypeContracted
            Ed_ReadContracted = EditorSettings.ReadContracted
            Ed_Translator = EditorSettings.Translator
        End Sub
#End Region

#Region " public overrides tostring "
        ''' <summary>
        ''' Number 3 named "Home" shows "3 Home"; an empty slot 3 with a blank name shows "3 -".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim result As String = Number.ToString & " " & Name
            If Me.Empty Then result &= "-"
            Return result
        End Function
#End Region


    End Class
#End Region

#Region "Strings"
    ''' <summary>
    ''' Default English texts; MyNew passes this object to FormReader.LocalizeStrings with
    ''' MainMenu.xml.
    ''' </summary>
    Friend Class IOProfiles_Strings
        Public DefaultProfileName As String = "New Profile"
#Region " Resources "
        Public DeleteEcho As String = "deleted character or word,next deleted character or word, actual character or word"
        Public LanguageRegions_Arabic_Greek_Hebrew_Russian_Western As String = "Arabic,Greek,Hebrew,Russian,Western"

        ''' <summary>
        ''' "_X_" marks where UseProfile inserts the profile name.
        ''' </summary>
        Public Msg_Profile_X_HasBeenLoaded As String = "Profile _X_ has been loaded!"
        Public NameOfProfile As String = "name"
        Public AskOverwrite As String = "overwrite?"
        Public AskDeleteProfile_X_ As String = "delete profile _X_?"
#End Region


    End Class
#End Region

End Class
