' Hosts a Windows Forms text box whose underlying text can be print or braille, and translates the
' content between the two whenever a braille code is chosen. Reading and writing braille codes are
' held separately. CultureID records the culture of the text actually stored in the base control.
' SetReadingCulture and SetWritingCulture pick a code and context, then hand it to SetCulture,
' which rewrites the base text and restores the selection. The overloaded Text, SelectionStart,
' SelectionLength and SelectedText members show the print view of braille content, mapping
' positions through the index arrays from DecontractWithIndexes. A nested tracker records whether
' the codes were fixed from the popup or by software, which decides whether focus changes reset
' them.
Imports System.ComponentModel
Imports nt.Controls.stringFunctions
Imports nt.vb2cs
Imports Braille

Namespace Controls

''' <summary>
''' Implements the braille code popup contract: the popup calls SetupBrailleCodePopup to fill its
''' controls, then either SetSelectedBrailleCode, which translates the text, or CorrectBrailleCode,
''' which reinterprets it, and SetFocus to return focus.
''' </summary>
<DesignTimeVisibleAttribute(True)> _
Public Class TextBox
    Inherits System.Windows.Forms.TextBox
    Implements BrailleCodePopUp.controlInterface

    Private _ShowWholeWords As Boolean = False
    Public Property ShowWholeWords() As Boolean
        <DefaultValue(False)> Get
            Return _ShowWholeWords
        End Get
        Set(ByVal value As Boolean)
            _ShowWholeWords = value
        End Set
    End Property
    Private _UseReadingVoiceForContent As Boolean = False
    ''' <summary>
    ''' Decides which language id is used whenever the culture falls back to a default (CultureID
    ''' getter and setter, Text setter, CultureReset): ContentLCID when True, SystemLCID when False.
    ''' </summary>
    Public Property UseReadingVoiceForContent() As Boolean
        Get
            Return _UseReadingVoiceForContent
        End Get
        Set(ByVal value As Boolean)
            _UseReadingVoiceForContent = value
        End Set
    End Property
    Private _UseReadingVoiceForLabel As Boolean = False
    Public Property UseReadingVoiceForLabel() As Boolean
        <DefaultValue(False)> Get
            Return _UseReadingVoiceForLabel
        End Get
        Set(ByVal value As Boolean)
            _UseReadingVoiceForLabel = value

        End Set
    End Property
    Private _LCID As Integer = 0
    Public Property LabelLCID() As Integer
        <DefaultValue(0)> Get
            Return _LCID
        End Get
        Set(ByVal value As Integer)
            _LCID = value
        End Set
    End Property
    Private _sayIfEmpty As Boolean = False
    <DefaultValue(False)> _
    Public Property SayIfEmpty() As Boolean
        Get
            Return _sayIfEmpty
        End Get
        Set(ByVal Value As Boolean)
            _sayIfEmpty = Value
        End Set
    End Property
    Private _ptbModified As Boolean = False
    ''' <summary>
    ''' Assigning any value, even False, also discards the cached print text, so the next SetCulture
    ''' re-reads the base text.
    ''' </summary>
    Friend Property ptbModified() As Boolean
        Get
            Return _ptbModified
        End Get
        Set(ByVal value As Boolean)
            _ptbModified = value
            originalText = Nothing
        End Set
    End Property
    Private _numericEntry As Boolean = False
    <DefaultValue(False)> _
    Public Property NumericEntry() As Boolean
        Get
            Return _numericEntry
        End Get
        Set(ByVal value As Boolean)
            _numericEntry = value
        End Set
    End Property
    Private _capitalizationOption As BrailleCoding.enCapitalizationOption
    <DefaultValue(0)> _
    Public Property CapitalizationOption() As BrailleCoding.enCapitalizationOption
        Get
            Return _capitalizationOption
        End Get
        Set(ByVal value As BrailleCoding.enCapitalizationOption)
            _capitalizationOption = value
        End Set
    End Property
    Private _supressBrailleCodeWarning As Boolean
    Public Property SupressBrailleCodeWarning() As Boolean
        Get
            Return _supressBrailleCodeWarning
        End Get
        Set(ByVal Value As Boolean)
            _supressBrailleCodeWarning = Value
        End Set
    End Property
    ''' <summary>
    ''' Wraps a single typed character in a BrailleString tagged with the current culture and lets
    ''' the writing code correct it in place; with no writing code the character's content comes
    ''' back uncorrected.
    ''' </summary>
    Friend Function checkBrailleOptions(ByVal c As Char) As String
        Dim s As New BrailleCoding.BrailleString(c, Me.CultureID)
        If Me.writingBrailleCode Is Nothing = False Then
            If Me.NumericEntry = True Then
                Me.writingBrailleCode.CorrectNumericString(s)
            ElseIf Me.CapitalizationOption <> BrailleCoding.enCapitalizationOption.None Then
                Me.writingBrailleCode.CorrectAutocapitalString(s, Me.CapitalizationOption)
            End If
        End If
        Return s.content
    End Function
    Sub New()
        MyBase.New()

        ' Every focus gain runs CultureReset and re-arms the once-per-focus technical warning.
        AddHandler Me.GotFocus, AddressOf MyGotFocus

        ' Lets OnTextChanged raise events normally until SetCulture sets the flag during its own
        ' rewrite.
        Me.contractingText = False

    End Sub

    ''' <summary>
    ''' When set and its brailleCultureResetBlocked is True, the Text setter ignores assignments
    ''' equal to the current print view.
    ''' </summary>
    Friend formReaderTextBox As FormReader.clsTextBoxControl

    ''' <summary>
    ''' Codes last chosen for displaying and for entering text; Nothing means SetCulture will look
    ''' up a default the next time it needs one.
    ''' </summary>
    Private readingBrailleCode As BrailleCoding.BrailleCodeObject
    Private writingBrailleCode As BrailleCoding.BrailleCodeObject
    ''' <summary>
    ''' Set by SetWritingCulture once typing starts; while True, SetReadingCulture does nothing and
    ''' SetWritingCulture reuses the writing code. CultureReset, resetBrailleSettings and a
    ''' read-only popup choice clear it.
    ''' </summary>
    Friend InputInProgress As Boolean
    Private brlCodeControl As New clsBrlCodeControl
    ''' <summary>
    ''' Culture of the text held in the base control; while Nothing, the CultureID getter builds a
    ''' fresh default on each read without storing it.
    ''' </summary>
    Private _BrlCuID As nt.BrailleCoding.BrailleCultureID

    ''' <summary>
    ''' Lets GiveTechnicalBrailleWarning return a code only once per focus when called while
    ''' editing.
    ''' </summary>
    Private techWarningGiven As Boolean
    ''' <summary>
    ''' True only while SetCulture replaces the base text, so the translation raises no TextChanged
    ''' event.
    ''' </summary>
    Private contractingText As Boolean
    Protected Sub MyGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.CultureReset()
        Me.techWarningGiven = False
    End Sub
    ''' <summary>
    ''' Drops the cached print text and replays the last string given to the Text setter, which
    ''' resets the culture to the default print culture, then reapplies the focus-time reset.
    ''' </summary>
    Friend Sub MasterSwitchComputerBrailleChanged()
        Me.originalText = Nothing
        Me.Text = Me.origText
        Me.CultureReset()
    End Sub
    ''' <summary>
    ''' Does nothing beyond ending input when the popup or software has fixed the codes (Temporary
    ''' or Software). Otherwise it clears the codes and, with the content voice on, relabels print
    ''' text (cached and live) to ContentLCID unless it carries the neutral id. It changes only the
    ''' culture tag, never the characters.
    ''' </summary>
    Friend Sub CultureReset() 'somewhat similar to declare. LCID of containing form may have changed
        Me.InputInProgress = False
        If Me.brlCodeControl.Permanence = enBrlCodeControl.None Then

            Me.resetBrailleSettings()
            If Me.UseReadingVoiceForContent = True Then
                If Me.originalText Is Nothing = False AndAlso Me.originalText.Context = BrailleCoding.enContext.print AndAlso Me.originalText.BrlCuID.LCID <> BrailleCoding.BrailleServices.NeutralContentLCID Then
                    originalText.BrlCuID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.ContentLCID, BrailleCoding.enBrailleCodes.unicode)
                End If
                If Me.CultureID.Context = BrailleCoding.enContext.print AndAlso Me.CultureID.LCID <> BrailleCoding.BrailleServices.NeutralContentLCID Then
                    Me.CultureID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.ContentLCID, BrailleCoding.enBrailleCodes.unicode)
                End If
            End If
        End If

    End Sub
    Private Sub resetBrailleSettings()
        ' Clearing the current code makes its getter look up a fresh default for CultureID on the
        ' next read.
        Me.CurrentBrailleCodeObject = Nothing
        Me.InputInProgress = False
        brlCodeControl.resetBrailleSettings(Me)

    End Sub
    ''' <summary>
    ''' Ticks "always" only for Permanent. The correct button is disabled on a read-only box because
    ''' CorrectBrailleCode rewrites the text.
    ''' </summary>
    Friend Sub SetupBrailleCodePopup(ByVal lb As ListBox, ByVal cbAlways As System.Windows.Forms.CheckBox, ByVal btnCorrect As System.Windows.Forms.Button) Implements BrailleCodePopUp.controlInterface.SetupBrailleCodePopup
        BrailleCoding.BrailleServices.AllBrailleCodes.FillListBox(lb, Me.CurrentBrailleCodeObject)
        cbAlways.Checked = Me.brlCodeControl.Permanence = enBrlCodeControl.Permanent
        btnCorrect.Enabled = (Me.ReadOnly = False)
    End Sub
    ''' <summary>
    ''' A code is stored as the reading code, the writing code, or both, according to its
    ''' suitability flags. Ending with Temporary makes CultureReset keep this choice across later
    ''' focus changes.
    ''' </summary>
    Friend Sub SetSelectedBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean) Implements BrailleCodePopUp.controlInterface.SetSelectedBrailleCode
        If brailleCode Is Nothing Then Return

        Dim brlCodeIsNew As Boolean = False
        Dim updateCurrentCode As Boolean = False

        If TypeOf brailleCode Is BrailleCoding.BrailleCodeObject Then
            With CType(brailleCode, BrailleCoding.BrailleCodeObject)
                If .IsSuitableForReading = True Then
                    readingBrailleCode = CType(brailleCode, BrailleCoding.BrailleCodeObject)
                    updateCurrentCode = True
                End If
                If .IsSuitableForWriting = True Then
                    writingBrailleCode = CType(brailleCode, BrailleCoding.BrailleCodeObject)
                    brlCodeIsNew = True
                End If
            End With
        End If
        ' While typing, a code usable for writing is applied at once. Otherwise typing ends and
        ' the writing code is dropped, so the reading branch below runs. Example: a read-only code
        ' picked mid-input sets InputInProgress False, clears writingBrailleCode, then translates
        ' with the reading code.
        If InputInProgress = True Then
            If brlCodeIsNew = True Then
                SetCulture(writingBrailleCode, BrailleCoding.enBraillePurposes.forWriting, BrailleCoding.enBrailleContext.NormalContext, False, False)
            Else
                InputInProgress = False
                writingBrailleCode = Nothing
            End If
        End If
        If InputInProgress = False Then
            If updateCurrentCode = True Then SetCulture(readingBrailleCode, BrailleCoding.enBraillePurposes.forReading, BrailleCoding.enBrailleContext.NormalContext, False, False)
        End If
        Me.brlCodeControl.SetTemporary()

    End Sub
    ''' <summary>
    ''' Unlike SetSelectedBrailleCode, this does not translate meaning; it reinterprets the existing
    ''' characters as belonging to the chosen code.
    ''' </summary>
    Friend Sub CorrectBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean) Implements BrailleCodePopUp.controlInterface.CorrectBrailleCode
        If brailleCode Is Nothing Then
        Else
            Dim newBrlCode As BrailleCoding.BrailleCodeObject = CType(brailleCode, BrailleCoding.BrailleCodeObject)
            If newBrlCode Is Nothing Then Exit Sub
            ' Print text relabelled as braille is first contracted with the code that was in use
            ' before the correction, then tagged with the new code's culture.
            If Me.CultureID.Context = BrailleCoding.enContext.print And newBrlCode.Context = BrailleCoding.enContext.braille Then
                If Me.CurrentBrailleCodeObject Is Nothing Then Exit Sub
                Dim s As String = Me.CurrentBrailleCodeObject.Contract(Me.BrailleText.content, True)
                Me.BrailleText = New BrailleCoding.BrailleString(s, newBrlCode.BrlCuID)

            ElseIf Me.CultureID.Context = BrailleCoding.enContext.braille And newBrlCode.Context = BrailleCoding.enContext.print Then
                Dim sb As New System.Text.StringBuilder(CType(Me.BrailleText, String))
                Dim i As Integer
                For i = 0 To sb.Length - 1
                    sb.Chars(i) = Braille.Tables.dots_to_char(CByte(AscW(sb.Chars(i)) And 255))
                Next
                ' The BrailleText setter also marks Software and picks default codes, so the
                ' assignments below must follow it to leave the chosen code in all three slots and
                ' the mode at Temporary.
                Me.BrailleText = New BrailleCoding.BrailleString(sb.ToString, newBrlCode.BrlCuID)

            Else
                ' Same context on both sides: only the culture tag changes, not the characters.
                Me.CultureID = newBrlCode.BrlCuID
            End If

            Me.CurrentBrailleCodeObject = newBrlCode
            readingBrailleCode = newBrlCode
            writingBrailleCode = newBrlCode

            Me.brlCodeControl.SetTemporary()
        End If
    End Sub
    Friend Sub SetFocus() Implements BrailleCodePopUp.controlInterface.SetFocus
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Example: with no culture set and UseReadingVoiceForContent True, each read returns a new
    ''' ContentLCID culture with the unicode code. Assigning Nothing stores that same default
    ''' instead.
    ''' </summary>
    Friend Property CultureID() As BrailleCoding.BrailleCultureID
        Get
            If _BrlCuID Is Nothing Then
                Dim lcid As Integer
                If Me.UseReadingVoiceForContent = True Then
                    lcid = BrailleCoding.BrailleServices.ContentLCID
                Else
                    lcid = BrailleCoding.BrailleServices.SystemLCID
                End If
                Return New BrailleCoding.BrailleCultureID(lcid, BrailleCoding.enBrailleCodes.unicode)
            Else
                Return _BrlCuID
            End If
        End Get
        Set(ByVal value As BrailleCoding.BrailleCultureID)
            If value Is Nothing Then
                Dim lcid As Integer
                If Me.UseReadingVoiceForContent = True Then
                    lcid = BrailleCoding.BrailleServices.ContentLCID
                Else
                    lcid = BrailleCoding.BrailleServices.SystemLCID
                End If
                _BrlCuID = New BrailleCoding.BrailleCultureID(lcid, BrailleCoding.enBrailleCodes.unicode)
            Else
                _BrlCuID = value
            End If

        End Set
    End Property
    ''' <summary>
    ''' NonLiteraryContext takes precedence over UncontractedContext. A read-only box, or the
    ''' setting to use the reading code initially, always uses the reading code, even Nothing, so
    ''' SetCulture picks a reading default. Otherwise the writing code stands in only when there is
    ''' no reading code.
    ''' </summary>
    Friend Sub SetReadingCulture()
        If InputInProgress = True Then Exit Sub
        Dim context As BrailleCoding.enBrailleContext
        If Me.NonLiteraryContext = True Then
            context = BrailleCoding.enBrailleContext.TechnicalContext
        ElseIf Me.UncontractedContext = True Then
            context = BrailleCoding.enBrailleContext.UncontractedContext
        Else
            context = BrailleCoding.enBrailleContext.NormalContext
        End If
        Dim brailleCode As BrailleCoding.BrailleCodeObject
        Dim purpose As BrailleCoding.enBraillePurposes
        If DefaultBrailleCodes.settings.SetReadingCodeInitiallyForEditing = True OrElse Me.ReadOnly = True Then
            brailleCode = readingBrailleCode
            purpose = BrailleCoding.enBraillePurposes.forReading
        ElseIf readingBrailleCode Is Nothing Then
            brailleCode = writingBrailleCode
            purpose = BrailleCoding.enBraillePurposes.forWriting
        Else
            brailleCode = readingBrailleCode
            purpose = BrailleCoding.enBraillePurposes.forReading
        End If
        SetCulture(brailleCode, purpose, context, False, False)
        ' Whatever SetCulture settled on, including a default it looked up, becomes the reading
        ' code.
        readingBrailleCode = Me.CurrentBrailleCodeObject

    End Sub
    Friend Function SetWritingCulture(Optional ByVal DetermineOnly As Boolean = False, Optional ByVal clearsSelection As Boolean = False, Optional ByVal context As BrailleCoding.enBrailleContext = BrailleCoding.enBrailleContext.NormalContext, Optional ByVal charInvolved As Char = vbNullChar) As Boolean
        ' True when the text is empty, wholly selected, or only whitespace; comparing a string to
        ' Nothing in VB is true for an empty string, so TrimStart catches all-blank text.
        Dim selectionDisturbsCulture As Boolean = MyBase.Text.Length = 0 Or ((MyBase.SelectionStart = 0 And MyBase.SelectionLength = MyBase.Text.Length) Or MyBase.Text.TrimStart = Nothing)
        ' Unless the codes were fixed (Temporary, Software or Permanent), typing over all of the
        ' content drops the writing code so a default suited to the new text is chosen.
        If selectionDisturbsCulture = True AndAlso Me.brlCodeControl.Permanence = enBrlCodeControl.None Then writingBrailleCode = Nothing
        ' A Normal request is upgraded from the box's own context flags only when no writing code
        ' exists; explicitly requested contexts are kept.
        If writingBrailleCode Is Nothing Then
            If context = BrailleCoding.enBrailleContext.NormalContext Then
                If NonLiteraryContext Then
                    context = BrailleCoding.enBrailleContext.TechnicalContext
                ElseIf UncontractedContext Then
                    context = BrailleCoding.enBrailleContext.UncontractedContext
                End If
            End If
        End If
        Dim changeNeeded As Boolean = False
        ' A non-blank character needs a switch when the requested context disagrees with the
        ' stored text. Example: typing "a" in Normal context while the text is print sets
        ' changeNeeded, so the target code becomes Nothing and SetCulture looks up a braille
        ' default.
        If charInvolved <> vbNullChar AndAlso Char.IsWhiteSpace(charInvolved) = False Then
            If (context <> BrailleCoding.enBrailleContext.ComputerBrailleContext AndAlso CultureID.Context = BrailleCoding.enContext.print) OrElse (context = BrailleCoding.enBrailleContext.ComputerBrailleContext AndAlso CultureID.Context = BrailleCoding.enContext.braille) Then
                changeNeeded = True
            End If
        End If
        ' Keystroke fast path: already typing with a writing code and no conflict, so the text is
        ' left alone.
        If changeNeeded = False AndAlso InputInProgress = True Then
            If Me.writingBrailleCode Is Nothing = False Then Return True
        End If
        Dim targetCodeObject As BrailleCoding.BrailleCodeObject = Me.writingBrailleCode
        If changeNeeded = True Then targetCodeObject = Nothing
        ' Existing text is ignored in the default lookup only when the selection covers all of it
        ' and the caller says the keystroke will replace it.
        SetCulture(targetCodeObject, BrailleCoding.enBraillePurposes.forWriting, context, selectionDisturbsCulture And clearsSelection, DetermineOnly)

        ' A determine-only call leaves input state and text untouched, though SetCulture may still
        ' store the code it chose.
        If DetermineOnly = False Then InputInProgress = True
        If changeNeeded = True Then
            ' Re-checks the contexts after SetCulture: True only if the text is now in the
            ' opposite context from before.
            Return (context <> BrailleCoding.enBrailleContext.ComputerBrailleContext AndAlso CultureID.Context = BrailleCoding.enContext.braille) OrElse (context = BrailleCoding.enBrailleContext.ComputerBrailleContext AndAlso CultureID.Context = BrailleCoding.enContext.print)
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' With no writing code, runs a determine-only SetWritingCulture, which stores a code without
    ''' rewriting the text, then reads that code's culture.
    ''' </summary>
    Friend ReadOnly Property WritingCulture() As BrailleCoding.BrailleCultureID
        Get
            If writingBrailleCode Is Nothing = True Then Me.SetWritingCulture(True)

            Return Me.writingBrailleCode.BrlCuID
        End Get
    End Property
    ''' <summary>
    ''' Returns the writing code to warn about when warnings are not suppressed, the codes were not
    ''' fixed from the popup, and the writing code is not the same object as the given default.
    ''' Returns Nothing otherwise. Editing calls return it only once per focus.
    ''' </summary>
    Friend Function GiveTechnicalBrailleWarning(ByVal onEditing As Boolean, ByVal defBrlCode As BrailleCoding.BrailleCodeObject) As BrailleCoding.BrailleCodeObject
        If Me.SupressBrailleCodeWarning = False AndAlso Me.brlCodeControl.warningOK AndAlso writingBrailleCode Is defBrlCode = False Then
            If onEditing AndAlso techWarningGiven Then Return Nothing
            techWarningGiven = True
            Return Me.writingBrailleCode
        End If
        Return Nothing
    End Function
    Public ReadOnly Property InputDotWidth() As BrailleCoding.enDotWidths
        Get
            If Me.writingBrailleCode Is Nothing Then
                ' Without a writing code, eight-dot input is assumed.
                Return BrailleCoding.enDotWidths.Dots8
            Else
                Return Me.writingBrailleCode.DotWidth
            End If
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Swallows the change raised by SetCulture's own rewrite, so listeners see only real
        ' edits.
        If Me.contractingText = True Then Exit Sub
        MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>
    ''' newBrailleCode is ByRef: when it is Nothing or unsuitable, the default found here is written
    ''' back into the caller's variable, even a field such as writingBrailleCode. If the code's
    ''' culture already matches CultureID, nothing is rewritten and the code is just recorded.
    ''' </summary>
    Private Sub SetCulture(ByRef newBrailleCode As BrailleCoding.BrailleCodeObject, ByVal purpose As BrailleCoding.enBraillePurposes, Optional ByVal context As BrailleCoding.enBrailleContext = BrailleCoding.enBrailleContext.NormalContext, Optional ByVal IgnoreExistingText As Boolean = False, Optional ByVal DetermineOnly As Boolean = False)
        Dim success As Boolean = False
        If Not newBrailleCode Is Nothing AndAlso Me.CultureID = newBrailleCode.BrlCuID Then
            success = True
        Else
            ' The first switch caches the base text with its current culture. When that was print,
            ' later switches contract from this print copy rather than from an earlier
            ' contraction.
            If Me.originalText Is Nothing Then Me.originalText = New BrailleCoding.BrailleString(MyBase.Text, Me.CultureID)

            Dim selectionDisturbsCulture As Boolean
            Dim newSelectionStart As Integer
            Dim newSelectionLength As Integer
            ' Read through the overloaded getters, so these are print-side positions. They are
            ' written back after CultureID changes, which remaps them into the new text.
            newSelectionStart = Me.SelectionStart
            newSelectionLength = Me.SelectionLength
            ' A caret at the end stays at the new end. A selection reaching the end is stretched
            ' to the new end, since lengths differ after contraction.
            selectionDisturbsCulture = (MyBase.SelectionStart >= MyBase.Text.Length)
            Dim wholeTextSelected As Boolean = (MyBase.SelectionStart + MyBase.SelectionLength >= MyBase.Text.Length)
            ' Saved because replacing the base text would otherwise change Modified.
            Dim dirtyFlag As Boolean = Me.Modified

            Dim s As BrailleCoding.BrailleString
            If Not Me.originalText Is Nothing Then
                s = Me.originalText
            Else
                s = New BrailleCoding.BrailleString(MyBase.Text, Me.CultureID)
            End If
            Dim contractIfNeeded As Boolean = True

            Dim replacementText As BrailleCoding.BrailleString
            ' Print source: use the given code if it suits this text and purpose, otherwise find a
            ' forwards default. Contract when the target is braille; otherwise just relabel.
            If s.Context = BrailleCoding.enContext.print Then
                If newBrailleCode Is Nothing OrElse newBrailleCode.IsSuitableForString(s.content, purpose) = False Then
                    Dim existingText As BrailleCoding.BrailleString = s
                    ' Determine-only and ignore-existing lookups choose a default without regard
                    ' to the current text.
                    If DetermineOnly OrElse IgnoreExistingText Then existingText = Nothing
                    newBrailleCode = BrailleCoding.BrailleServices.FindGeneralDefault(purpose, s.LCID, existingText, context, BrailleCoding.enTranslationDirection.forwards)
                End If
                If newBrailleCode.Context = BrailleCoding.enContext.braille Then
                    replacementText = newBrailleCode.Contract(s.content, False)
                Else
                    replacementText = s
                    replacementText.BrlCuID = newBrailleCode.BrlCuID
                End If

            Else
                ' Braille text can only be read back with a current code. Without one, nothing
                ' changes and no code is recorded.
                If Me.CurrentBrailleCodeObject Is Nothing Then Exit Sub
                If newBrailleCode Is Nothing Then
                    Dim existingText As BrailleCoding.BrailleString = s
                    If DetermineOnly OrElse IgnoreExistingText Then existingText = Nothing
                    newBrailleCode = BrailleCoding.BrailleServices.FindGeneralDefault(purpose, s.LCID, existingText, context, BrailleCoding.enTranslationDirection.back)
                End If

                ' Braille to print: decontract with the code that produced the text.
                If newBrailleCode.Context = BrailleCoding.enContext.print Then
                    replacementText = Me.CurrentBrailleCodeObject.Decontract(s.content)
                Else
                    ' Braille to different braille: decontract with the current code, then
                    ' contract with the new one if the result is print. Same culture: keep as is.
                    If newBrailleCode.BrlCuID <> Me.CurrentBrailleCodeObject.BrlCuID Then
                        replacementText = Me.CurrentBrailleCodeObject.Decontract(s.content)
                        If replacementText.Context = BrailleCoding.enContext.print Then replacementText = newBrailleCode.Contract(replacementText.content, False)
                    Else
                        replacementText = s
                    End If

                End If

            End If
            ' The text is replaced only when the produced string carries the chosen code's
            ' culture; otherwise nothing is applied and success stays False.
            If replacementText.BrlCuID = newBrailleCode.BrlCuID Then
                success = True
                If DetermineOnly = False Then
                    Me.contractingText = True
                    ' CultureID must change before the selection setters run so they map positions
                    ' using the new culture.
                    Me.CultureID = replacementText.BrlCuID

                    MyBase.Text = replacementText.content

                    If selectionDisturbsCulture = True Then
                        MyBase.SelectionStart = MyBase.Text.Length
                    Else
                        Me.SelectionStart = newSelectionStart
                    End If
                    If wholeTextSelected = True Then
                        MyBase.SelectionLength = MyBase.Text.Length - MyBase.SelectionStart
                    Else
                        Me.SelectionLength = newSelectionLength
                    End If
                    Me.Modified = dirtyFlag
                    Me.contractingText = False
                End If
            End If
        End If
        ' Also reached in determine-only mode, which is how WritingCulture obtains a code without
        ' altering the text.
        If success = True Then
            Me.CurrentBrailleCodeObject = newBrailleCode
            If purpose = BrailleCoding.enBraillePurposes.forReading Then
                Me.readingBrailleCode = newBrailleCode
            ElseIf purpose = BrailleCoding.enBraillePurposes.forWriting Then
                Me.writingBrailleCode = newBrailleCode
            End If
        End If
    End Sub

    ''' <summary>
    ''' Print text comes back unchanged; braille text is decontracted with the current code, or
    ''' returns an empty string when no code can be found.
    ''' </summary>
    Friend Function Decontract(ByVal s As String) As String

        If Me.CultureID.Context = BrailleCoding.enContext.print Then
            Return s
        ElseIf Me.CurrentBrailleCodeObject Is Nothing = False Then
            Return Me.CurrentBrailleCodeObject.Decontract(s)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' From how the selection members use it, OutputPositions maps a base-text index to a print
    ''' index and InputPositions maps a print index back. Without a code, it returns an empty string
    ''' in the print version of the culture.
    ''' </summary>
    Friend Function DecontractWithIndexes(Optional ByRef OutputPositions As Integer() = Nothing, Optional ByRef InputPositions As Integer() = Nothing, Optional ByRef CursorPosition As Integer = Nothing, Optional ByRef TypeForm As Byte() = Nothing, Optional ByVal Mode As Integer = 0) As BrailleCoding.BrailleString
        If Me.CurrentBrailleCodeObject Is Nothing = False Then
            Return Me.CurrentBrailleCodeObject.DecontractWithIndexes(MyBase.Text, Me.CultureID, OutputPositions, InputPositions, CursorPosition, TypeForm, Mode)
        Else
            Return New BrailleCoding.BrailleString("", Me.CultureID.PrintVersion)
        End If

    End Function
    ''' <summary>
    ''' Lazily looks up a writing default for CultureID and caches it, so setting Nothing forces a
    ''' fresh lookup on the next read.
    ''' </summary>
    Friend Property CurrentBrailleCodeObject() As BrailleCoding.BrailleCodeObject
        Get
            If Me._currentBrailleCode Is Nothing Then
                Me._currentBrailleCode = BrailleCoding.BrailleServices.FindSpecificDefault(BrailleCoding.enBraillePurposes.forWriting, BrailleCoding.enTranslationDirection.back, CultureID)
            End If
            Return _currentBrailleCode
        End Get
        Set(ByVal value As BrailleCoding.BrailleCodeObject)
            Me._currentBrailleCode = value
        End Set
    End Property

    Private _currentBrailleCode As BrailleCoding.BrailleCodeObject

    ''' <summary>
    ''' Goes through the overloaded Text, so it is the print length. Example: three braille cells
    ''' that decontract to five letters give 5.
    ''' </summary>
    Public ReadOnly Property TextLength() As Integer
        Get
            Return Me.Text.Length
        End Get
    End Property

    ''' <summary>
    ''' Cached print form reused by SetCulture and the Text getter; cleared by the Text and
    ''' BrailleText setters, ptbModified and MasterSwitchComputerBrailleChanged.
    ''' </summary>
    Dim originalText As BrailleCoding.BrailleString
    ''' <summary>
    ''' Last value passed to the Text setter, recorded even when the setter exits early, so
    ''' MasterSwitchComputerBrailleChanged can replay it.
    ''' </summary>
    Private origText As String = ""
    Public Overloads Property Text() As String
        Get
            ' Print view: raw text when stored as print, else the cached print original, else a
            ' fresh decontraction of the braille.
            If Me.CultureID.Context = BrailleCoding.enContext.print Then
                Return MyBase.Text
            ElseIf originalText Is Nothing = False AndAlso originalText.Context = BrailleCoding.enContext.print Then
                Return originalText.content
            Else
                Return Me.Decontract(MyBase.Text)
            End If
        End Get
        Set(ByVal value As String)
            Me.origText = value
            ' Skips reassignment while the reset is blocked and the value matches the current
            ' print view.
            If Me.formReaderTextBox Is Nothing = False AndAlso Me.formReaderTextBox.brailleCultureResetBlocked = True AndAlso value = Me.Text Then Exit Property
            ' Assigning the same print text already cached keeps the current braille display
            ' instead of resetting it.
            If originalText Is Nothing = False AndAlso originalText.Context = BrailleCoding.enContext.print AndAlso originalText.content = value Then Exit Property
            Me.ptbModified = False
            ' New text is always treated as print in the default unicode culture; the codes are
            ' cleared unless Permanent, so the next SetCulture chooses afresh.
            If (Me.UseReadingVoiceForContent) Then
                Me.CultureID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.ContentLCID, BrailleCoding.enBrailleCodes.unicode)
            Else
                Me.CultureID = New BrailleCoding.BrailleCultureID(BrailleCoding.BrailleServices.SystemLCID, BrailleCoding.enBrailleCodes.unicode)
            End If
            Me.resetBrailleSettings()
            originalText = Nothing
            MyBase.Text = value
        End Set
    End Property
    Friend Function TextForBrlDisplay(ByVal contents As String) As String
        ' Contracts print content for a braille display; content already stored as braille is
        ' passed through unchanged.
        If Me.CultureID.Context = BrailleCoding.enContext.print AndAlso Me.CurrentBrailleCodeObject Is Nothing = False Then
            Return Me.CurrentBrailleCodeObject.Contract(contents, True)
        Else
            Return contents
        End If
    End Function
    Public Property BrailleText() As BrailleCoding.BrailleString

        Get
            ' Wraps the raw base text and its culture with no translation.
            Dim s As New BrailleCoding.BrailleString(MyBase.Text, Me.CultureID)
            Return s
        End Get
        Set(ByVal value As BrailleCoding.BrailleString)
            ' Adopts the value's culture as stored braille: both context flags are cleared, the
            ' mode becomes Software so CultureReset leaves it alone, and specific default codes
            ' for that culture are set before the raw content is written.
            Me.CultureID = value.BrlCuID
            Me.UseReadingVoiceForContent = False
            Me.UncontractedContext = False
            Me.NonLiteraryContext = False
            Me.resetBrailleSettings()
            Me.brlCodeControl.SetSoftware()
            Me.readingBrailleCode = BrailleCoding.BrailleServices.FindSpecificDefault(BrailleCoding.enBraillePurposes.forReading, BrailleCoding.enTranslationDirection.back, CultureID)
            Me.writingBrailleCode = BrailleCoding.BrailleServices.FindSpecificDefault(BrailleCoding.enBraillePurposes.forWriting, BrailleCoding.enTranslationDirection.back, CultureID)
            Me.originalText = Nothing
            Me.ptbModified = False
            MyBase.Text = value.content
        End Set
    End Property

    Public Overloads Property SelectionStart() As Integer
        Get

            Dim s As Integer = MyBase.SelectionStart
            ' Print text, or a caret at 0, needs no mapping. Example: if base index 2 maps to
            ' print index 4, the getter returns 4.
            If Me.CultureID.Context = BrailleCoding.enContext.print OrElse s = 0 Then Return s

            Dim OutputPositions() As Integer
            Me.DecontractWithIndexes(OutputPositions)
            If OutputPositions Is Nothing Then
                Return s
            Else
                Return OutputPositions(MyBase.SelectionStart)
            End If
        End Get
        Set(ByVal value As Integer)
            ' Position 0 maps to 0 without building index arrays.
            If Me.CultureID.Context = BrailleCoding.enContext.print OrElse value = 0 Then
                MyBase.SelectionStart = value

            Else
                Dim InputPositions() As Integer
                InputPositions = Nothing
                Me.DecontractWithIndexes(, InputPositions)
                If InputPositions Is Nothing Then
                    MyBase.SelectionStart = value
                Else
                    MyBase.SelectionStart = InputPositions(value)
                End If
            End If
        End Set
    End Property

    Public Overloads Property SelectionLength() As Integer
        Get
            Dim l As Integer = MyBase.SelectionLength
            ' Example: start 1 mapped to 2 and end 3 mapped to 6 gives a print length of 4.
            If Me.CultureID.Context = BrailleCoding.enContext.print OrElse l = 0 Then Return l

            Dim OutputPositions() As Integer
            Me.DecontractWithIndexes(OutputPositions)
            If OutputPositions Is Nothing Then
                Return MyBase.SelectionLength
            Else
                Return OutputPositions(MyBase.SelectionStart + MyBase.SelectionLength) - OutputPositions(MyBase.SelectionStart)
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.CultureID.Context = BrailleCoding.enContext.print OrElse value = 0 Then
                MyBase.SelectionLength = value
            Else
                Dim OutputPositions() As Integer = Nothing
                Dim InputPositions() As Integer
                Me.DecontractWithIndexes(OutputPositions, InputPositions)
                If InputPositions Is Nothing OrElse OutputPositions Is Nothing Then
                    MyBase.SelectionLength = value
                Else
                    ' Maps the print start plus the requested length back to a base index, then
                    ' subtracts the base start.
                    MyBase.SelectionLength = InputPositions(OutputPositions(MyBase.SelectionStart) + value) - MyBase.SelectionStart
                End If
            End If
        End Set
    End Property

    Public Overloads Property SelectedText() As String
        Get
            If Me.CultureID.Context = BrailleCoding.enContext.print Then Return MyBase.SelectedText
            Dim selectionPosition As Integer
            Dim selLength As Integer
            Dim OutputPositions() As Integer
            Dim s As String
            ' Cuts the selection out of the decontracted print text using the mapped start and
            ' end.
            s = Me.DecontractWithIndexes(OutputPositions)
            If OutputPositions Is Nothing Then
                Return MyBase.SelectedText
            Else
                selectionPosition = OutputPositions(MyBase.SelectionStart)
                selLength = OutputPositions(MyBase.SelectionStart + MyBase.SelectionLength) - selectionPosition
                Return s.Substring(selectionPosition, selLength)
            End If
        End Get
        Set(ByVal value As String)
            ' For braille content, the value is spliced into the decontracted text and assigned
            ' through Text, which turns the whole content into print in the default culture.
            If Me.CultureID.Context = BrailleCoding.enContext.print Then
                MyBase.SelectedText = value
            Else
                Dim selectionPosition As Integer
                Dim selLength As Integer
                Dim OutputPositions() As Integer
                Dim s As String
                OutputPositions = Nothing
                s = Me.DecontractWithIndexes(OutputPositions)
                If OutputPositions Is Nothing Then
                    MyBase.SelectedText = value
                Else
                    selectionPosition = OutputPositions(MyBase.SelectionStart)
                    selLength = OutputPositions(MyBase.SelectionStart + MyBase.SelectionLength) - selectionPosition
                    s = s.Remove(selectionPosition, selLength)
                    s = s.Insert(selectionPosition, value)
                    Me.Text = s
                End If
            End If

        End Set
    End Property

    Private _NonLiteraryContext As Boolean = False
    <DefaultValue(False)> _
    Public Property NonLiteraryContext() As Boolean
        Get
            Return _NonLiteraryContext
        End Get
        Set(ByVal value As Boolean)
            _NonLiteraryContext = value
        End Set
    End Property
    Private _UncontractedContext As Boolean = False
    <DefaultValue(False)> _
    Public Property UncontractedContext() As Boolean
        Get
            Return _UncontractedContext
        End Get
        Set(ByVal value As Boolean)
            _UncontractedContext = value
        End Set
    End Property
    Private _AllowBrailleCodeChanges As Boolean = True
    <DefaultValue(True)> _
    Public Property AllowBrailleCodeChanges() As Boolean
        Get
            Return _AllowBrailleCodeChanges
        End Get
        Set(ByVal value As Boolean)
            _AllowBrailleCodeChanges = value
        End Set
    End Property

    ''' <summary>
    ''' Records what fixed the current codes: None lets CultureReset and whole-text typing reset
    ''' them, Temporary comes from the popup, Software from BrailleText. Warnings are allowed for
    ''' None and Software.
    ''' </summary>
    Private Class clsBrlCodeControl
        Private brlCodeControlSetting As enBrlCodeControl = enBrlCodeControl.None
        Public permanentReadingBrailleCode As BrailleCoding.BrailleCodeObject
        Public permanentWritingBrailleCode As BrailleCoding.BrailleCodeObject

        Public Overloads ReadOnly Property warningOK() As Boolean
            Get
                Return Me.brlCodeControlSetting = enBrlCodeControl.None OrElse Me.brlCodeControlSetting = enBrlCodeControl.Software
            End Get
        End Property
        Public ReadOnly Property Permanence() As enBrlCodeControl
            Get
                Return Me.brlCodeControlSetting
            End Get
        End Property
        Public Sub SetNone()
            Me.brlCodeControlSetting = enBrlCodeControl.None
            Me.permanentReadingBrailleCode = Nothing
            Me.permanentWritingBrailleCode = Nothing
        End Sub
        ''' <summary>
        ''' Each mode setter also forgets the stored permanent codes.
        ''' </summary>
        Public Sub SetTemporary()
            Me.brlCodeControlSetting = enBrlCodeControl.Temporary
            Me.permanentReadingBrailleCode = Nothing
            Me.permanentWritingBrailleCode = Nothing
        End Sub
        Public Sub SetSoftware()
            Me.brlCodeControlSetting = enBrlCodeControl.Software
            Me.permanentReadingBrailleCode = Nothing
            Me.permanentWritingBrailleCode = Nothing
        End Sub
        ''' <summary>
        ''' Permanent restores the stored codes to the text box; every other mode drops back to None
        ''' and clears both codes.
        ''' </summary>
        Public Sub resetBrailleSettings(ByVal tb As TextBox)
            If Me.Permanence = enBrlCodeControl.Permanent Then
                tb.readingBrailleCode = permanentReadingBrailleCode
                tb.writingBrailleCode = permanentWritingBrailleCode

            Else
                Me.SetNone()
                tb.readingBrailleCode = Nothing
                tb.writingBrailleCode = Nothing
            End If
        End Sub
    End Class
    Private Enum enBrlCodeControl
        None = 0
        Temporary = 1
        Permanent = 2
        Software = 3
    End Enum
End Class

End Namespace
