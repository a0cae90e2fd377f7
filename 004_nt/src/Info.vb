' Manages the braille translator registry. A culture helper masks Windows locale IDs and turns
' them into CultureInfo objects. List classes hold translator objects and look them up by culture
' ID, name or language. BrailleServices keeps shared lists of all translators and of the defaults
' for each purpose. Its init fills AllBrailleCodes with computer-braille translators for each
' configured language and with translators loaded by reflection from ntGrade2*.dll files. The
' default lists restore their entries by translator name from BrailleCodes.xml, so init has to run
' before RestoreDefaults. FindGeneralDefault and FindSpecificDefault walk a fallback chain from
' the ordinary defaults through the technical defaults and the full list to a newly created
' computer-braille translator, and Contract and Decontract use that chain to translate text.
Imports nt.Controls
Imports nt.Xml.Base
Imports System.IO

Public Class CultureTools
    ''' <summary>
    ''' Locale ID of the invariant culture; it has no bits above the low byte, so
    ''' IsNeutralCulture(127) returns True.
    ''' </summary>
    Public Const InvariantCulture As Integer = 127

    ''' <summary>
    ''' Keeps only the low byte of the locale ID and drops the sublanguage bits, so regional
    ''' variants collapse to one number: 1031 (&amp;H0407) and 3079 (&amp;H0C07) both give 7.
    ''' BRFlcidList relies on this to keep one entry per language.
    ''' </summary>
    Public Shared Function NeutralCulture(ByVal LCID As Integer) As Integer
        Dim i As Integer
        i = LCID And &HFF
        Return i
    End Function

    ''' <summary>
    ''' True when bits 8 to 15 are all clear. For example, 7 gives True, while 1031 (&amp;H0407)
    ''' leaves &amp;H0400 and gives False. Bits above 15 are not tested.
    ''' </summary>
    Public Shared Function IsNeutralCulture(ByVal LCID As Integer) As Boolean
        Dim i As Integer
        i = LCID And &HFF00
        Return (i = 0)
    End Function

    ''' <summary>
    ''' Returns the configured culture directly when the ID is the device language. Other IDs are
    ''' constructed on each call. An ID whose construction threw is remembered, and later calls
    ''' answer it with Config.CultureInfo without trying again, while the failing call itself
    ''' returns nt.Strings.MyCultureInfo().
    ''' </summary>
    Friend Shared Function cs_getCI(ByVal lcid As Integer) As Globalization.CultureInfo
        If lcid = Config.DeviceLanguage Then
            Return Config.CultureInfo
        End If

        ' A Static local, so the comma-separated record of failed IDs survives between calls for
        ' the life of the process and is shared by every caller.
        Static badCultures As String = ""

        Try
            If badCultures.IndexOf(lcid.ToString & ",") < 0 Then
                Return New System.Globalization.CultureInfo(lcid)
            Else
                Return Config.CultureInfo
            End If
        Catch ex As Exception
            ' Appends the ID followed by a comma, so the IndexOf test above finds it on later
            ' calls.
            badCultures = badCultures & lcid.ToString & ","
            Return nt.Strings.MyCultureInfo()
        End Try
    End Function

End Class

Namespace BrailleCoding

#Region "classes"

    ''' <summary>
    ''' A named, ordered collection of translator objects. The name doubles as the key under which
    ''' Backup and Restore keep the list's translator names in BrailleCodes.xml. Duplicates are
    ''' judged by object identity, not by equal field values.
    ''' </summary>
    Public Class BrailleCodeList
        Implements System.Collections.IEnumerable

        '-------------------------------------
        ' Lists
        '-------------------------------------

        Protected tList As List(Of BrailleCodeObject) ' list of translators 'sort by filename
        ''' <summary>
        ''' Returned by ToString and passed to FormReader as this list's storage key.
        ''' </summary>
        Private name As String

        ''' <summary>
        ''' Restore, Backup and SetAndBackup each overwrite this with semicolon-separated translator
        ''' names.
        ''' </summary>
        Public XMLSetting As String = "" ' translator names, separated by ";"


        '=======================================================================================================
        ' list "classes"
        '=======================================================================================================

        Public Sub New(ByVal name As String)
            Me.name = name
            tList = New List(Of BrailleCodeObject)
        End Sub

        Public Overrides Function ToString() As String
            ToString = name
        End Function


        '-------------------------------------------------------
        Public Overridable Function Add(ByVal newT As BrailleCodeObject) As Boolean
            ' Appends the object unless it is Nothing or that same instance is already listed, and
            ' returns whether it was added; a different object with identical data is still
            ' accepted. The method is Overridable, so AddRange, Restore and SetAndBackup pick up
            ' the per-language replacement in BrailleCodeDefaults.
            Dim cI As BrailleCodeObject

            If newT Is Nothing Then Return False

            For Each cI In tList
                If cI Is newT Then Return False ' object instances
            Next


            tList.Add(newT)

            Return True
        End Function

        '-------------------------------------------------------
        ' add all from list "l"
        '-------------------------------------------------------
        Public Sub AddRange(ByVal l As List(Of BrailleCodeObject))
            ' Goes through the overridable Add, so each entry is filtered exactly as a single add
            ' would be; the per-item results are discarded.
            Dim newT As BrailleCodeObject

            For Each newT In l
                Add(newT)
            Next
        End Sub

        '-------------------------------++++----------------------
        ' sort
        '-------------------------------++++----------------------
        Public Sub Sort()
            ' Uses the default comparer of BrailleCodeObject. The order matters because every Find
            ' method below returns the first match in list order.
            tList.Sort()
        End Sub

        '-------------------------------------------------------
        ' find specific
        '-------------------------------------------------------
        Public Function FindSpecific(ByVal BrlCuID As BrailleCultureID, ByVal direction As enTranslationDirection) As BrailleCodeObject
            ' Returns the first entry with an equal culture ID that works in the requested
            ' direction: back needs CanDecontract, forwards needs CanContract, and dontCare takes
            ' the first ID match. Example: with two entries for one ID where only the second can
            ' decontract, a back request skips the first and returns the second. Returns Nothing
            ' when no entry qualifies.
            Dim cI As BrailleCodeObject

            For Each cI In tList
                If cI.BrlCuID = BrlCuID Then
                    If (direction = enTranslationDirection.back And cI.CanDecontract) Then
                        Return cI
                    ElseIf (direction = enTranslationDirection.forwards And cI.CanContract) Then
                        Return cI
                    ElseIf direction = enTranslationDirection.dontCare Then
                        Return cI
                    End If
                End If
            Next

            FindSpecific = Nothing
        End Function

        '-------------------------------------------------------
        ' is member
        '-------------------------------------------------------
        Public Function IsMember(ByVal tmatch As BrailleCodeObject) As Boolean
            ' An identity test, matching the duplicate rule in Add.
            Dim cI As BrailleCodeObject

            For Each cI In tList
                If cI Is tmatch Then Return True ' object instance
            Next

            Return False
        End Function

        '-------------------------------------------------------
        ' find by name
        '-------------------------------------------------------
        Public Function FindByName(ByVal name As String) As BrailleCodeObject
            ' A linear search by translator name; the first match wins, and Nothing comes back
            ' when none matches. Restore and SetAndBackup resolve stored names through this on
            ' AllBrailleCodes.
            Dim cI As BrailleCodeObject

            For Each cI In tList
                If cI.TranslatorName = name Then
                    Return cI
                End If
            Next

            FindByName = Nothing
        End Function

        '-------------------------------------------------------
        ' find by code name
        '-------------------------------------------------------
        Public Function FindByCodeName(ByVal name As String) As BrailleCodeObject
            ' Same search as FindByName, but it compares BrailleCodeName instead.
            Dim cI As BrailleCodeObject

            For Each cI In tList
                If cI.BrailleCodeName = name Then
                    Return cI
                End If
            Next

            FindByCodeName = Nothing
        End Function

        '-------------------------------------------------------
        ' find suitable code
        '-------------------------------------------------------
        Public Function FindSuitableCode(ByVal LCID As Integer, ByVal direction As enTranslationDirection) As BrailleCodeObject
            ' Picks a translator for a locale ID by its two-letter language, and falls back to an
            ' invariant-culture translator.
            Dim cI2 As BrailleCodeObject
            Dim ci_neutral As BrailleCodeObject
            Dim CultureInfo As System.Globalization.CultureInfo
            Dim TwoLetterISOLanguageName As String

            ' cs_getCI can hand back a fallback culture, so its LCID is checked before the
            ' language name is trusted. When the IDs differ, the name stays empty and only entries
            ' whose two-letter name is empty can match.
            CultureInfo = CultureTools.cs_getCI(LCID)
            If CultureInfo.LCID = LCID Then
                TwoLetterISOLanguageName = CultureInfo.TwoLetterISOLanguageName
            Else
                TwoLetterISOLanguageName = ""
            End If

            ci_neutral = Nothing

            ' Scans in list order. Invariant-culture entries are never returned as a language
            ' match; the last one seen is kept as the fallback, with no direction check. Example:
            ' LCID 1031 resolves to "de"; for forwards, a German entry without CanContract is
            ' skipped and the next German entry with it is returned. If nothing fits, the
            ' remembered invariant entry or Nothing comes back.
            For Each cI2 In tList
                If cI2.IsInvariantCulture() Then
                    ci_neutral = cI2
                ElseIf cI2.TwoLetterISOLanguageName = TwoLetterISOLanguageName Then
                    If (direction = enTranslationDirection.back And cI2.CanDecontract) Then
                        Return cI2
                    ElseIf (direction = enTranslationDirection.forwards And cI2.CanContract) Then
                        Return cI2
                    ElseIf direction = enTranslationDirection.dontCare Then
                        Return cI2
                    End If
                End If
            Next

            Return ci_neutral
        End Function

        '-------------------------------------------------------
        ' find suitable code
        '-------------------------------------------------------
        Public Function FindSuitableCode(ByVal twoLetterLangName As String) As BrailleCodeObject
            ' Same scan as the LCID overload, but with a given two-letter name and no direction
            ' test, so the first non-invariant entry with that name wins.
            Dim ci As BrailleCodeObject
            Dim ci_lang_invariant As BrailleCodeObject

            ci_lang_invariant = Nothing

            For Each ci In tList
                If ci.IsInvariantCulture() Then
                    ci_lang_invariant = ci
                ElseIf ci.TwoLetterISOLanguageName = twoLetterLangName Then
                    Return ci
                End If
            Next

            FindSuitableCode = ci_lang_invariant
        End Function

        '-------------------------------------------------------
        ' count
        '-------------------------------------------------------
        Public Function Count() As Integer
            Return tList.Count
        End Function

        '-------------------------------------
        ' Backup / Restore List
        '-------------------------------------
        Friend Class listBackup
            ''' <summary>
            ''' Carries the translator names, each followed by ";". This instance is handed to
            ''' FormReader, which reads or writes it under the list's name in BrailleCodes.xml.
            ''' </summary>
            Public listString As String

            ''' <summary>
            ''' Clears listString first, so that when nothing is stored for the list it stays empty
            ''' and nothing is added. Stored names are resolved against
            ''' BrailleServices.AllBrailleCodes, so that list must already be filled. Names with no
            ''' match are skipped, and found entries are added to whatever the list already holds
            ''' through its overridable Add.
            ''' </summary>
            Friend Sub RestoreList(ByVal list As BrailleCodeList)
                Dim t As String
                Dim ci As BrailleCodeObject

                listString = ""

                FormReader.ReadUserData(Me, "BrailleCodes.xml", list.ToString)

                list.XMLSetting = listString

                ' Splitting "a;b;" yields a trailing empty piece, which the test below skips.
                For Each t In listString.Split(";".ToCharArray)
                    If t <> "" Then
                        ci = BrailleServices.AllBrailleCodes.FindByName(t.Trim)
                        If Not ci Is Nothing Then list.Add(ci)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Builds listString from each entry's TranslatorName.content followed by ";" in list
            ''' order, then persists it and mirrors it into XMLSetting. An empty list stores an
            ''' empty string.
            ''' </summary>
            Friend Sub BackupList(ByVal list As BrailleCodeList)
                Dim ci As BrailleCodeObject

                listString = ""
                For Each ci In list
                    listString = listString & ci.TranslatorName.content & ";"
                Next

                FormReader.WriteUserData(Me, "BrailleCodes.xml", list.ToString)

                list.XMLSetting = listString
            End Sub

        End Class

        ''' <summary>
        ''' Loads this list's entries from user data and adds them to the current contents; see
        ''' RestoreList.
        ''' </summary>
        Public Sub Restore()
            Dim br As New listBackup
            br.RestoreList(Me)
        End Sub

        ''' <summary>
        ''' Writes the translator names currently in this list to user data.
        ''' </summary>
        Public Sub Backup()
            Dim br As New listBackup
            br.BackupList(Me)
        End Sub

        ''' <summary>
        ''' Adds the translators named in a semicolon-separated string, then persists the whole
        ''' list. The list is not cleared first. Backup replaces XMLSetting with the names actually
        ''' in the list, so names that found no translator drop out and entries already present are
        ''' kept.
        ''' </summary>
        Public Sub SetAndBackup(ByVal xmlString As String)
            Dim t As String
            Dim ci As BrailleCodeObject

            Me.XMLSetting = xmlString

            For Each t In xmlString.Split(";".ToCharArray)
                If t <> "" Then
                    ci = BrailleServices.AllBrailleCodes.FindByName(t.Trim)
                    If Not ci Is Nothing Then Add(ci)
                End If
            Next

            Backup()
        End Sub


        '-------------------------------------
        ' Listbox
        '-------------------------------------
        Public Sub FillListBox(ByRef lb As ListBox, ByVal selectedBrailleCode As BrailleCodeObject)
            ' Binds the live internal list, not a copy. With no requested selection, the first
            ' item is chosen when one exists; otherwise the given object is selected.
            lb.DataSource = tList

            If selectedBrailleCode Is Nothing Then
                If lb.Items.Count > 0 Then lb.SelectedIndex = 0
            Else
                lb.SelectedItem = selectedBrailleCode
            End If
        End Sub

        '-------------------------------------------------------
        ' get enumerator
        '-------------------------------------------------------
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Hands out the inner list's enumerator, so adding or removing entries while a caller
            ' iterates makes the next step throw.
            Return DirectCast(tList.GetEnumerator(), System.Collections.IEnumerator)
        End Function
    End Class

    ''' <summary>
    ''' A default list for one purpose. Adding a translator first removes a stored entry with the
    ''' same two-letter language.
    ''' </summary>
    Public Class BrailleCodeDefaults
        Inherits BrailleCodeList

        ''' <summary>
        ''' The purpose this list serves, fixed at construction and exposed through SuitabilityType.
        ''' </summary>
        Dim _suitabilityType As BrailleCodeObject.enSuitabilities

        Public ReadOnly Property SuitabilityType() As BrailleCodeObject.enSuitabilities
            Get
                Return _suitabilityType
            End Get
        End Property

        '=======================================================================================================
        ' list "classes"
        '=======================================================================================================
        Public Sub New(ByVal name As String, ByVal type As BrailleCodeObject.enSuitabilities)
            MyBase.New(name)
            _suitabilityType = type
        End Sub

        '-------------------------------------------------------
        Public Overloads Function Add(ByVal twoLetterLang As String, ByVal newPref As BrailleCodeObject) As Boolean
            ' Removes the first entry whose two-letter language equals twoLetterLang, then appends
            ' newPref, so a replaced language moves to the end. It returns False without any
            ' change only when that entry is newPref itself. Example: with [en:A, de:B], Add("de",
            ' C) gives [en:A, de:C].
            Dim cI As BrailleCodeObject

            For Each cI In tList
                If cI.TwoLetterISOLanguageName = twoLetterLang Then
                    If cI Is newPref Then Return False ' object instances
                    ' Exit For right after Remove is required, because continuing the For Each
                    ' over a modified List would throw.
                    tList.Remove(cI)
                    Exit For
                End If
            Next

            ' The base Add still refuses Nothing and an instance already present elsewhere in the
            ' list, but its result is not passed on to the caller.
            MyBase.Add(newPref)

            Return True
        End Function

        '-------------------------------------------------------
        Public Overrides Function Add(ByVal newT As BrailleCodeObject) As Boolean
            ' Routes every plain Add, including those from AddRange, Restore and SetAndBackup,
            ' through the language replacement, keyed on the translator's own language.
            If newT Is Nothing Then Return False
            Return Add(newT.TwoLetterISOLanguageName, newT)
        End Function

    End Class

    '=======================================================================================================
    ' list of neutral cultures with braille support
    '=======================================================================================================
    Public Class BRFlcidList
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' Holds neutral locale IDs only. Add and Contains both mask with NeutralCulture, so 1031
        ''' and 7 count as the same entry.
        ''' </summary>
        Protected list As List(Of Integer)

        '-------------------------------------------------------
        Public Sub New()
            list = New List(Of Integer)
        End Sub

        '-------------------------------------------------------
        Public Sub Add(ByVal lcid As Integer)
            ' Example: Add(1031) stores 7, and a later Add(3079) also maps to 7 and is ignored.
            lcid = CultureTools.NeutralCulture(lcid)
            If Not list.Contains(lcid) Then list.Add(lcid)
        End Sub

        '-------------------------------------------------------
        Public Function Contains(ByVal lcid As Integer) As Boolean
            lcid = CultureTools.NeutralCulture(lcid)
            Contains = list.Contains(lcid)
        End Function

        '-------------------------------------------------------
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return DirectCast(list.GetEnumerator(), System.Collections.IEnumerator)
        End Function

    End Class
    '=======================================================================================================
    ' cursor position details for translator
    '=======================================================================================================
    Public Class brfCursorDetails
        ''' <summary>
        ''' The character offset given at construction, where the ByRef argument is only read. Page
        ''' starts at -1, while line and column start at 0.
        ''' </summary>
        Public position As Integer
        Public page As Integer
        Public line As Integer
        Public column As Integer

        Public Sub New(ByRef cursorPosition As Integer)
            position = cursorPosition
            page = -1
        End Sub
    End Class

#End Region

    Public Class BrailleServices
        ''' <summary>
        ''' Created lazily by the DefaultBRFparameters getter.
        ''' </summary>
        Private Shared _defaultBRFparameters As BRFparameters

        ''' <summary>
        ''' Every translator known to the program, filled by init. The default lists and the name
        ''' lookups resolve against it.
        ''' </summary>
        Friend Shared AllBrailleCodes As New BrailleCodeList("all")
        ''' <summary>
        ''' Defaults for each purpose, each restored by RestoreDefaults from BrailleCodes.xml under
        ''' its own list name.
        ''' </summary>
        Friend Shared ReadingDefaultCodes As New BrailleCodeDefaults("ReadingDefs", BrailleCodeObject.enSuitabilities.forReading)
        Friend Shared WritingDefaultCodes As New BrailleCodeDefaults("WritingDefs", BrailleCodeObject.enSuitabilities.forWriting)
        Friend Shared TechnicalWritingDefaultCodes As New BrailleCodeDefaults("G0WritingDefs", BrailleCodeObject.enSuitabilities.forTechWriting)
        Friend Shared TechnicalReadingDefaultCodes As New BrailleCodeDefaults("G0ReadingDefs", BrailleCodeObject.enSuitabilities.forTechReading)

        Private Shared _BRFlcids As New BRFlcidList
        Public Shared ReadOnly Property BRFlcids() As BRFlcidList
            Get
                Return _BRFlcids
            End Get
        End Property
        ''' <summary>
        ''' Built by the BrailleLanguages constructor during shared field initialization; init then
        ''' adds the language of each translator.
        ''' </summary>
        Public Shared LanguageList As New BrailleLanguages

        ''' <summary>
        ''' Must run after init, since Restore looks up stored names in AllBrailleCodes.
        ''' </summary>
        Friend Shared Sub RestoreDefaults()
            ReadingDefaultCodes.Restore()
            WritingDefaultCodes.Restore()
            TechnicalWritingDefaultCodes.Restore()
            TechnicalReadingDefaultCodes.Restore()
        End Sub

        ''' <summary>
        ''' The system ID and the content ID both come from Config.DeviceLanguage, so both neutral
        ''' variants return the same value, for example 7 for 1031.
        ''' </summary>
        Public Shared Function NeutralSystemLCID() As Integer
            NeutralSystemLCID = CultureTools.NeutralCulture(Config.DeviceLanguage)
        End Function
        ''' <summary>
        ''' Reads the same Config.DeviceLanguage value as ContentLCID.
        ''' </summary>
        Public Shared Function SystemLCID() As Integer
            SystemLCID = Config.DeviceLanguage
        End Function

        Public Shared Function ContentLCID() As Integer
            ContentLCID = Config.DeviceLanguage
        End Function

        Public Shared Function NeutralContentLCID() As Integer
            NeutralContentLCID = CultureTools.NeutralCulture(Config.DeviceLanguage)
        End Function

        ''' <summary>
        ''' Chooses a translator by stepping down through contexts: the ordinary defaults, the
        ''' technical defaults, grade 1 for uncontracted requests, computer braille, then any
        ''' suitable entry in AllBrailleCodes, and finally a newly created computer-braille
        ''' translator. Each step runs only while the context variable still names it.
        ''' </summary>
        Public Shared Function FindGeneralDefault(ByVal purpose As enBraillePurposes, _
                                                  ByVal LCID As Integer, _
                                                  Optional ByVal sourceStr As BrailleString = Nothing,
                                                                   Optional ByVal context As enBrailleContext = enBrailleContext.NormalContext,
                                                                   Optional ByVal direction As enTranslationDirection = enTranslationDirection.dontCare) As BrailleCodeObject

            Dim BrailleCodeObject As BrailleCodeObject = Nothing

            ' The master switch overrides whatever context the caller passed.
            If Braille.BrailleSettings.MasterswitchComputerbraille Then
                context = enBrailleContext.ComputerBrailleContext
            End If

            FindGeneralDefault = Nothing

            ' Normal and uncontracted contexts start with the purpose's ordinary defaults. Reading
            ' uses the reading list, and every other purpose uses the writing list.
            If context <> enBrailleContext.ComputerBrailleContext AndAlso context <> enBrailleContext.TechnicalContext Then

                If purpose = enBraillePurposes.forReading Then
                    BrailleCodeObject = ReadingDefaultCodes.FindSuitableCode(LCID, direction)
                Else
                    BrailleCodeObject = WritingDefaultCodes.FindSuitableCode(LCID, direction)
                End If

                ' When there is no ordinary default for this language, the search drops to the
                ' technical lists.
                If BrailleCodeObject Is Nothing Then
                    context = enBrailleContext.TechnicalContext
                Else

                    ' A braille-context translator that reports itself unsuitable for print source
                    ' text is also dropped to the technical lists. Without sourceStr, this check
                    ' is skipped.
                    If Not sourceStr Is Nothing _
                    AndAlso sourceStr.Context = enContext.print _
                    AndAlso BrailleCodeObject.Context = enContext.braille _
                    AndAlso Not BrailleCodeObject.IsSuitableForString(sourceStr.content, purpose) Then
                        context = enBrailleContext.TechnicalContext
                    End If

                End If

            End If

            ' Example: for reading, LCID 1031, normal context and no German reading default, the
            ' context becomes technical and TechnicalReadingDefaultCodes is searched. If that list
            ' also has nothing, the context becomes computer braille.
            If context = enBrailleContext.TechnicalContext Then

                If purpose = enBraillePurposes.forReading Then
                    BrailleCodeObject = TechnicalReadingDefaultCodes.FindSuitableCode(LCID, direction)
                Else
                    BrailleCodeObject = TechnicalWritingDefaultCodes.FindSuitableCode(LCID, direction)
                End If

                If BrailleCodeObject Is Nothing Then
                    context = enBrailleContext.ComputerBrailleContext
                End If

            End If

            ' For an uncontracted request whose ordinary default is grade 2, the grade 1 code of
            ' the same locale is looked up through the full FindSpecificDefault chain. If none
            ' exists, computer braille is used.
            If context = enBrailleContext.UncontractedContext AndAlso BrailleCodeObject.BrlCuID.Code = enBrailleCodes.grade2 Then
                Dim grade1CuID As New BrailleCultureID(BrailleCodeObject.BrlCuID.LCID, enBrailleCodes.grade1)
                Dim grade1Trans As BrailleCodeObject = FindSpecificDefault(purpose, direction, grade1CuID)

                If grade1Trans Is Nothing Then
                    context = enBrailleContext.ComputerBrailleContext
                Else
                    BrailleCodeObject = grade1Trans
                End If

            End If

            ' Replaces any earlier result with the unicode code for the requested LCID. This is
            ' reached when the master switch or the caller forces computer braille, or when the
            ' technical or grade 1 step found nothing.
            If context = enBrailleContext.ComputerBrailleContext Then
                BrailleCodeObject = FindSpecificDefault(purpose, direction, New BrailleCultureID(LCID, enBrailleCodes.unicode))
            End If

            ' The last resorts: any suitable code from the full list, and then a translator built
            ' by CreateComputerBrailleTranslator for the ID.
            If BrailleCodeObject Is Nothing Then
                BrailleCodeObject = AllBrailleCodes.FindSuitableCode(LCID, direction)
            End If

            If BrailleCodeObject Is Nothing Then
                BrailleCodeObject = BrailleCodeObject.CreateComputerBrailleTranslator(LCID)
            End If

            FindGeneralDefault = BrailleCodeObject
        End Function

        ''' <summary>
        ''' Looks for an exact culture ID, filtered by direction, first in the ordinary defaults for
        ''' the purpose, then in the technical defaults, then in all codes. Only when the ID has
        ''' print context is a computer-braille translator created as the final fallback; otherwise
        ''' the result can be Nothing.
        ''' </summary>
        Public Shared Function FindSpecificDefault(ByVal purpose As enBraillePurposes, _
                                                  ByVal direction As enTranslationDirection, _
                                                  ByVal BrlCuID As BrailleCultureID) As BrailleCodeObject

            Dim BrailleCodeObject As BrailleCodeObject

            If purpose = enBraillePurposes.forReading Then
                BrailleCodeObject = ReadingDefaultCodes.FindSpecific(BrlCuID, direction)
            Else
                BrailleCodeObject = WritingDefaultCodes.FindSpecific(BrlCuID, direction)
            End If

            If BrailleCodeObject Is Nothing Then

                If purpose = enBraillePurposes.forReading Then
                    BrailleCodeObject = TechnicalReadingDefaultCodes.FindSpecific(BrlCuID, direction)
                Else
                    BrailleCodeObject = TechnicalWritingDefaultCodes.FindSpecific(BrlCuID, direction)
                End If

            End If

            If BrailleCodeObject Is Nothing Then
                BrailleCodeObject = AllBrailleCodes.FindSpecific(BrlCuID, direction)
            End If

            If BrailleCodeObject Is Nothing AndAlso BrlCuID.Context = enContext.print Then
                BrailleCodeObject = BrailleCodeObject.CreateComputerBrailleTranslator(BrlCuID.LCID)
            End If

            FindSpecificDefault = BrailleCodeObject

        End Function

        '***************************************************************************************
        ' init braille service, load translators from dlls
        '***************************************************************************************
        Friend Shared Sub init()
            ' Order matters here. Computer-braille translators for each configured language go in
            ' first and DLL translators after; the list is then sorted, and only then are
            ' translator languages merged into LanguageList, which skips two-letter codes it
            ' already has.
            Dim BrailleCodeObject As BrailleCodeObject
            Dim brailleLanguage As BrailleServices.languageItem

            ' search for computerbraille
            For Each brailleLanguage In LanguageList
                ' System defaults
                BrailleCodeObject = BrailleCodeObject.CreateComputerBrailleTranslator(brailleLanguage)
                ' Add ignores a Nothing result and any instance already present.
                If Not BrailleCodeObject Is Nothing Then AllBrailleCodes.Add(BrailleCodeObject)
            Next
            ' search for contracted braille
            AllBrailleCodes.AddRange(LoadTranslators())
            AllBrailleCodes.Sort()
            ' LanguageList.Add does not re-sort, so languages first seen here appear after the
            ' sorted configured ones.
            For Each BrailleCodeObject In AllBrailleCodes
                LanguageList.Add(BrailleCodeObject.TwoLetterISOLanguageName, BrailleCodeObject.MajorLanguageName)
            Next

        End Sub

        ''' <summary>
        ''' Finds a back-direction translator for the exact culture ID. If no translator can
        ''' decontract, the text is returned unchanged, wrapped with the requested culture ID.
        ''' </summary>
        Public Shared Function Decontract(ByVal purpose As enBraillePurposes, _
                                          ByVal BrailleText As String, _
                                          ByVal BrlCuID As BrailleCultureID) As BrailleString

            Dim BrailleCodeObject As BrailleCodeObject
            BrailleCodeObject = FindSpecificDefault(purpose, enTranslationDirection.back, BrlCuID)
            If Not BrailleCodeObject Is Nothing AndAlso BrailleCodeObject.CanDecontract Then
                Decontract = BrailleCodeObject.Decontract(BrailleText)
            Else
                Decontract = New BrailleString(BrailleText, BrlCuID)
            End If

        End Function

        ''' <summary>
        ''' Contracts print text with the reading default for the locale. IndexPos works both ways:
        ''' a value of 0 or more asks for index tracking and is passed by reference into
        ''' ContractWithIndexes. It comes back as -1 when the chosen translator does not do indexes.
        ''' </summary>
        Public Shared Function Contract(ByVal PrintText As String, _
                                        Optional ByVal NoCapitalSigns As Boolean = False, _
                                        Optional ByVal UseReadingLanguage As Boolean = False, _
                                        Optional ByVal LCID As Integer = 0, _
                                        Optional ByRef IndexPos As Integer = -1) As String


            ' Empty input returns at once, without any translator lookup.
            If PrintText = "" Then Return PrintText

            ' LCID 0 means the caller gave none; both fallbacks read Config.DeviceLanguage.
            If LCID = 0 Then
                If UseReadingLanguage Then
                    LCID = ContentLCID()
                Else
                    LCID = SystemLCID()
                End If
            End If

            Dim BrailleCodeObject As BrailleCodeObject
            ' Uses the forReading defaults and the forwards direction. The text is wrapped with
            ' the locale's unicode code and passed along for FindGeneralDefault's suitability
            ' check.
            BrailleCodeObject = FindGeneralDefault(enBraillePurposes.forReading, _
                LCID, _
                New BrailleString(PrintText, New BrailleCultureID(LCID, enBrailleCodes.unicode)), _
                enBrailleContext.NormalContext, _
                enTranslationDirection.forwards)

            If IndexPos >= 0 And Not BrailleCodeObject.DoesIndexes Then
                IndexPos = -1
            End If

            ' Capitals are removed only for braille-context translators; for example, "Hello" is
            ' contracted as "hello".
            If NoCapitalSigns AndAlso BrailleCodeObject.Context = enContext.braille Then
                PrintText = PrintText.ToLower
            End If

            If IndexPos < 0 Then ' no index info
                Return BrailleCodeObject.Contract(PrintText, True)
            Else
                Return BrailleCodeObject.ContractWithIndexes(PrintText, True, Nothing, Nothing, IndexPos, Nothing, 0)
            End If

        End Function

        ''' <summary>
        ''' Thin wrappers over AllBrailleCodes lookups; each returns Nothing when no entry matches.
        ''' </summary>
        Public Shared Function FindBrailleCodeObjectByName(ByVal name As String) As BrailleCodeObject
            FindBrailleCodeObjectByName = AllBrailleCodes.FindByName(name)
        End Function
        Public Shared Function FindBrailleCodeObjectByCodeName(ByVal name As String) As BrailleCodeObject
            FindBrailleCodeObjectByCodeName = AllBrailleCodes.FindByCodeName(name)
        End Function

        ''' <summary>
        ''' Tests for the Unicode Braille Patterns block, U+2800 to U+28FF inclusive. For example,
        ''' U+2801 gives True and "A" (U+0041) gives False.
        ''' </summary>
        Public Shared Function isBrailleUnicode(ByVal c As Char) As Boolean
            isBrailleUnicode = (&H2800 <= AscW(c)) And (AscW(c) <= &H28FF)
        End Function

        ''' <summary>
        ''' Searches only the top level of the Strings.Pathes.Local directory for ntGrade2*.dll. A
        ''' directory that does not exist yields an empty list.
        ''' </summary>
        Friend Shared Function LoadTranslators() As List(Of BrailleCodeObject)
            Dim dInfo As DirectoryInfo
            Dim Translators As New List(Of BrailleCodeObject)

            dInfo = New DirectoryInfo(Strings.Pathes.Local)

            LoadTransInDir(dInfo, "ntGrade2*.dll", Translators)

            Return Translators
        End Function

        Private Shared Sub LoadTransInDir(ByVal di As DirectoryInfo, ByVal searchPattern As String, ByRef Translators As List(Of BrailleCodeObject))
            Dim fiA As FileInfo()
            Dim fi As FileInfo

            If Not di.Exists Then Exit Sub

            fiA = di.GetFiles(searchPattern)
            If fiA.GetLength(0) > 0 Then
                For Each fi In fiA
                    CallLoader(fi.FullName, Translators)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Loads the assembly, takes its first module, and looks for a type named after the module
        ''' name passed through Strings.Pathes.remove_ext plus ".Translators", with a GetTranslators
        ''' method. An instance is created, the method is invoked, and only a result whose runtime
        ''' type name is List`1 is cast and appended. Any exception, such as a type that is not
        ''' found, an unloadable assembly or a list of another element type, is caught and
        ''' discarded, so that DLL adds nothing and the scan goes on.
        ''' </summary>
        Private Shared Sub CallLoader(ByVal fullName As String, ByRef Translators As List(Of BrailleCodeObject))
            Try
                Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(fullName)
                Dim module1 As System.Reflection.Module = assembly.GetModules()(0)
                Dim classType As Type = module1.GetType(Strings.Pathes.remove_ext(module1.Name) & ".Translators")
                Dim method As System.Reflection.MethodInfo = classType.GetMethod("GetTranslators")

                Dim translatorObject As Object
                Dim getTranslators As Object

                If Not method Is Nothing Then
                    translatorObject = assembly.CreateInstance(classType.ToString)
                    getTranslators = method.Invoke(translatorObject, Nothing)
                    If getTranslators.GetType().Name = "List`1" Then
                        Dim tmpTranslators As List(Of BrailleCodeObject) = DirectCast(getTranslators, List(Of BrailleCodeObject))
                        Translators.AddRange(tmpTranslators)
                    End If
                End If

            Catch ex As Exception

            End Try

        End Sub

        '***************************************************************************************
        ' local config for one language item
        '***************************************************************************************
        Friend Class languageItem
            Implements IComparable, IEquatable(Of languageItem)

            ''' <summary>
            ''' The display text, which ToString returns; equality and ordering ignore it.
            ''' </summary>
            Public ReadOnly languageName As String
            Public ReadOnly twoLetterCode As String

            Public Sub New(ByVal twoLetterCode As String, ByVal languageName As String)
                Me.languageName = languageName
                Me.twoLetterCode = twoLetterCode
            End Sub

            Public Overrides Function ToString() As String
                ToString = Me.languageName
            End Function

            '***********************************************************************************************************************
            ' Sorting
            '***********************************************************************************************************************

            ' Implementation of the IComparable Interface

            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                ' Orders by two-letter code with String.CompareTo, which is culture-sensitive.
                ' Comparing with anything that is not a languageItem, including Nothing, throws.
                If TypeOf obj Is languageItem Then
                    Return twoLetterCode.CompareTo(CType(obj, languageItem).twoLetterCode)
                Else
                    Throw New System.ArgumentException("Object is not a languageItem")
                End If
            End Function

            ' Implementation of the IEquatable Interface

            Public Overloads Function Equals(ByVal other As languageItem) As Boolean Implements IEquatable(Of languageItem).Equals
                ' Two items are equal when their codes match, whatever their names; for example,
                ' ("en","English") equals ("en","Englisch"). List.Contains and IndexOf use this,
                ' so BrailleLanguages.Add and FillListBox match by code only. Passing Nothing
                ' throws ArgumentException.
                If TypeOf other Is languageItem Then
                    Return twoLetterCode = other.twoLetterCode
                Else
                    Throw New System.ArgumentException("Object is not a languageItem")
                End If
            End Function

        End Class

        '***************************************************************************************
        ' list of braille supported cultures, based on translators
        '***************************************************************************************
        Public Class BrailleLanguages
            Implements System.Collections.IEnumerable

            ''' <summary>
            ''' Source string in the form "code,Name;code,Name", where each code must be exactly two
            ''' characters.
            ''' </summary>
            Public LanguagesSupportedInBraille As String
            Private languageList As List(Of BrailleServices.languageItem)

            Public Sub New()

                ' The built-in string depends on the device language, and GenerateLanguageList
                ' parses it unless the localization call below changes this field.
                Select Case Config.DeviceLanguage
                    Case 1031 ' German
                        LanguagesSupportedInBraille = "de,Deutsch;en,Englisch"
                    Case 1033 ' English
                        LanguagesSupportedInBraille = "en,English;es,Spanish"
                    Case 1036 ' French
                        LanguagesSupportedInBraille = "en,Anglais;fr,Français"
                    Case 1030 ' Danish
                        LanguagesSupportedInBraille = "en,Engelsk;da,Dansk"
                    Case Else ' default, English
                        LanguagesSupportedInBraille = "en,English"
                End Select

                FormReader.LocalizeStrings_Shared(Me, "MainMenu.xml", "BrailleLanguageSupport", Nothing)

                ' build list of languages
                GenerateLanguageList()

            End Sub

            ''' <summary>
            ''' Rebuilds the list from scratch. An entry without exactly one comma, or with a code
            ''' that is not two characters long, is written to the error file together with the
            ''' whole string and skipped. The rest is sorted by code; for example,
            ''' "en,Englisch;de,Deutsch" yields de then en.
            ''' </summary>
            Private Sub GenerateLanguageList()
                Dim t As String
                Dim ta() As String

                languageList = New List(Of BrailleServices.languageItem)
                For Each t In LanguagesSupportedInBraille.Split(";"c)
                    If Not t Is Nothing Then
                        ta = t.Split(","c)
                        If ta.Length <> 2 OrElse ta(0).Length <> 2 Then
                            Globals.err_file.write("Error in ""MainMenu.xml<BrailleLanguageSupport><LanguagesSupportedInBraille>"" localization string (" & LanguagesSupportedInBraille & ")", True)
                        Else
                            languageList.Add(New BrailleServices.languageItem(ta(0), ta(1)))
                        End If
                    End If
                Next
                languageList.Sort()
            End Sub

            ''' <summary>
            ''' Appends only when no item with the same code exists, and does not re-sort.
            ''' </summary>
            Friend Sub Add(ByVal TwoLetterCode As String, ByVal languageName As String)
                Dim newLanguageItem As New BrailleServices.languageItem(TwoLetterCode, languageName)
                If Not languageList.Contains(newLanguageItem) Then
                    languageList.Add(newLanguageItem)
                End If
            End Sub

            ''' <summary>
            ''' Refills the box between BeginUpdate and EndUpdate. Items are added in list order, so
            ''' list indexes and box indexes match.
            ''' </summary>
            Public Sub FillListBox(ByVal listbox As ListBox, ByVal defISOname As String)

                Dim newItem As BrailleServices.languageItem
                Dim indexOfDef As Integer

                listbox.BeginUpdate()

                listbox.Items.Clear()

                indexOfDef = -1

                For Each newItem In languageList
                    listbox.Items.Add(newItem)
                    If Not defISOname Is Nothing AndAlso defISOname = newItem.twoLetterCode Then
                        indexOfDef = listbox.Items.Count - 1
                    End If
                Next

                ' When nothing matched defISOname, selects the item whose code equals the
                ' configured culture's two-letter name. IndexOf compares codes only, so the native
                ' name passed here plays no part, and -1 comes back when that language is absent.
                If indexOfDef = -1 Then
                    listbox.SelectedIndex = languageList.IndexOf(New BrailleServices.languageItem(Config.CultureInfo.TwoLetterISOLanguageName, Config.CultureInfo.NativeName))
                Else
                    listbox.SelectedIndex = indexOfDef
                End If

                listbox.EndUpdate()

            End Sub

            Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
                Return DirectCast(languageList.GetEnumerator, System.Collections.IEnumerator)
            End Function
        End Class

        ''' <summary>
        ''' The getter creates a BRFdefaults on first access and again after Nothing has been
        ''' assigned. The setter stores the value and writes it at once under "BRFparameters" in
        ''' BrailleCodes.xml.
        ''' </summary>
        Public Shared Property DefaultBRFparameters() As BRFparameters
            Get
                If _defaultBRFparameters Is Nothing Then
                    _defaultBRFparameters = New BRFdefaults
                End If
                Return _defaultBRFparameters
            End Get
            Set(ByVal value As BRFparameters)
                _defaultBRFparameters = value
                FormReader.WriteUserData(_defaultBRFparameters, "BrailleCodes.xml", "BRFparameters")
            End Set
        End Property

        Friend Class BRFdefaults
            Inherits BRFparameters

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Sets the built-in values first, then passes this object to ReadUserData with the
            ''' same file and key that the DefaultBRFparameters setter writes to.
            ''' </summary>
            Public Overrides Sub setToDefaults()

                Me.formatOnSave = True
                Me.stripFormatOnOpen = True
                Me.stripPageNumbers = True
                Me.stripPageBreaks = True
                Me.usesUpperCaseCodes = True
                Me.usesUpperExtCodes = True
                Me.includePageBreaks = True
                Me.includePageNumbers = True
                Me.minSpacesBeforePageNumber = 3
                Me.lineWidth = 40
                Me.pageLength = 26

                FormReader.ReadUserData(Me, "BrailleCodes.xml", "BRFparameters")
            End Sub
        End Class


    End Class
End Namespace
