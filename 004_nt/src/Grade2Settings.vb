Option Strict On
Option Explicit On
Imports Evvelio.Net.Storage
Imports Evvelio.Net.Parsing.HTML

''' <summary>
''' Settings form for choosing the grade-two translator and whether typing and reading use
''' contracted braille. It is hidden rather than closed, so one instance can be shown again.
''' </summary>
Friend Class Grade2Settings

    ''' <summary>
    ''' The done event and the per-call fnCallback both receive OK or Cancel when the form is
    ''' dismissed.
    ''' </summary>
    Public Delegate Sub doneEventHandler(ByVal result As DialogResult)
    Public Event done As doneEventHandler
    Public Delegate Sub fnCallback(ByVal result As DialogResult)

	Public Sub New()
		MyBase.New()
		
		'obligatorischer Aufruf für den Windows Form-Designer
		InitializeComponent()
		MyNew()
	End Sub

    ''' <summary>
    ''' Loads localized control texts from "Editor.xml" and wires BT_OK and BT_Cancel as the default
    ''' and cancel buttons.
    ''' </summary>
    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Holds the translator picked in the list. It is only written to
    ''' clsGrade2Translator.ActualTranslator when the user saves.
    ''' </summary>
    Private MyActualTranslator As GradeTwo
    Private BrailleFileTranslator As BrailleCoding.BrailleCodeObject
	Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Editor.xml")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
	End Sub
    ''' <summary>
    ''' Each Show call replaces the stored callback. It becomes Nothing when Show is called without
    ''' one.
    ''' </summary>
    Dim cb As fnCallback = Nothing
    ''' <summary>
    ''' Reloads every control from the stored settings, so edits discarded by Cancel do not reappear
    ''' on the next Show.
    ''' </summary>
    Public Overloads Sub Show(Optional ByVal callback As fnCallback = Nothing)
        cb = callback
        CB_MasterswitchComputerbraille.Checked = Braille.BrailleSettings.MasterswitchComputerbraille
        CB_TypeInGrade2.Checked = EditorSettings.TypeContracted
        CB_ReadInGrade2.Checked = EditorSettings.ReadContracted

        LB_Translator.SuspendLayout()
        LB_Translator.Items.Clear()

        Dim TM As GradeTwo
        ' With no translators, a placeholder string is added so that index 0 always exists.
        ' Selecting it leaves both translator fields Nothing.
        If clsGrade2Translator.AvailableTranslators.Count > 0 Then
            For Each TM In clsGrade2Translator.AvailableTranslators
                LB_Translator.Items.Add(TM)
            Next
        Else
            LB_Translator.Items.Add("No translators avaliable")
        End If

        If clsGrade2Translator.ActualTranslator Is Nothing Then
            LB_Translator.SelectedIndex = 0
        Else
            ' If the current translator is not among the items, SelectedIndex stays -1, so the
            ' first item is selected instead.
            Try
                LB_Translator.SelectedItem = clsGrade2Translator.ActualTranslator
                If LB_Translator.SelectedIndex = -1 Then LB_Translator.SelectedIndex = 0
            Catch ex As Exception
                LB_Translator.SelectedIndex = 0
            End Try
        End If

        LB_Translator.ResumeLayout()
        ' Applies the masterswitch and translator capabilities to the enabled state once the list
        ' is filled.
        UpdateControls()
        

        MyBase.Show()
        Me.Focus()
        CB_MasterswitchComputerbraille.Focus()
    End Sub
    ''' <summary>
    ''' A checked masterswitch disables all translator controls. Otherwise typing follows
    ''' canDecontract and reading follows canContract, and both are disabled when no GradeTwo is
    ''' selected.
    ''' </summary>
    Private Sub UpdateControls()
        If CB_MasterswitchComputerbraille.Checked Then
            LB_Translator.Enabled = False
            CB_ReadInGrade2.Enabled = False
            CB_TypeInGrade2.Enabled = False
        Else
            LB_Translator.Enabled = True
            If MyActualTranslator Is Nothing Then
                CB_TypeInGrade2.Enabled = False
                CB_ReadInGrade2.Enabled = False
            Else
                CB_TypeInGrade2.Enabled = MyActualTranslator.canDecontract
                CB_ReadInGrade2.Enabled = MyActualTranslator.canContract
            End If
        End If
    End Sub
    Private Sub BtSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoSaveClick()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoCancelClick()
    End Sub
    Private Sub LB_Translator_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB_Translator.SelectedIndexChanged

        Dim neu = LB_Translator.SelectedItem
        ' Both fields are cleared first, so only the kind of object now selected is kept.
        MyActualTranslator = Nothing
        BrailleFileTranslator = Nothing
        If neu IsNot Nothing AndAlso neu.GetType().Name = "GradeTwo" Then
            MyActualTranslator = DirectCast(neu, GradeTwo)
        ElseIf TypeOf neu Is BrailleCoding.BrailleCodeObject Then
            BrailleFileTranslator = DirectCast(neu, BrailleCoding.BrailleCodeObject)
        End If

        UpdateControls()
    End Sub

    Private Sub CB_MasterswitchComputerbraille_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_MasterswitchComputerbraille.CheckStateChanged
        UpdateControls()
    End Sub
    Private Sub DoSaveClick()
        ' Saving with the placeholder selected stores Nothing here and an empty translator name
        ' below.
        clsGrade2Translator.ActualTranslator = MyActualTranslator
        ' Only .save() goes through the With target. The other values are assigned on
        ' EditorSettings.
        With Editor.settings
            EditorSettings.TypeContracted = CB_TypeInGrade2.Checked
            EditorSettings.ReadContracted = CB_ReadInGrade2.Checked
            If MyActualTranslator Is Nothing Then
                EditorSettings.Translator = ""
            Else
                EditorSettings.Translator = MyActualTranslator.Name
            End If
            .save()
        End With
        ' Braille user data is saved and the menu refreshed only when the masterswitch differs
        ' from its stored value.
        If Not CB_MasterswitchComputerbraille.Checked = Braille.BrailleSettings.MasterswitchComputerbraille Then

            ' If value changed
            Braille.BrailleSettings.MasterswitchComputerbraille = CB_MasterswitchComputerbraille.Checked
            Braille.SaveUserData()
            ProntoMenu.updateVisibility()
            'update Menu
        End If
        ' The form is hidden before notifying, then the done event is raised, then the callback
        ' from Show is called.
        Hide()
        RaiseEvent done(DialogResult.OK)
        If Not cb Is Nothing Then cb(DialogResult.OK)
    End Sub
    Private Sub DoCancelClick()
        'statt Close Hide um wiederverwendbar zu sein
        Hide()
        ' Cancel writes nothing back, and the unchanged checkboxes are reloaded on the next Show.
        RaiseEvent done(DialogResult.Cancel)
        If Not cb Is Nothing Then cb(DialogResult.Cancel)
    End Sub
End Class
