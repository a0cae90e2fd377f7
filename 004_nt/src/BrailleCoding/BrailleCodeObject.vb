' Describes one braille code (translator) with its localized names, culture, dot width and
' suitability flags, plus a set of optional translation delegates that are fixed when the object
' is created. Create parses a rootless XML fragment of sibling elements and checks that the names
' and a culture are present. It derives the capability flags from which delegates were supplied,
' or forces them all on for a print context. It then registers the new object in the
' BrailleServices default-code dictionaries and BRF LCID list. The public translation members call
' those delegates and fall back step by step when one is missing; the indexed variants build
' approximate position maps with fillPosArray. Objects compare equal by TranslatorName text and
' sort by language, with the machine's language first.
Imports System.Xml

Namespace BrailleCoding
    Public Class BrailleCodeObject
        Implements IBrailleString
        Implements IComparable(Of BrailleCodeObject)
        ''' <summary>
        ''' Selects which check the default Suitability property performs: reading and writing are
        ''' computed from capabilities, while the two technical values read stored flags.
        ''' </summary>
        Public Enum enSuitabilities
            forReading = 0
            forWriting = 1
            forTechReading = 2
            forTechWriting = 3
        End Enum
        ''' <summary>
        ''' Required by Create, which returns Nothing without it; equality, ToString, CompareTo and
        ''' IBrailleString.Content all read it.
        ''' </summary>
        Public TranslatorName As BrailleString
        Public BrailleCodeName As BrailleString
        ''' <summary>
        ''' Optional; when no FriendlyName element was given, the property below falls back to
        ''' BrailleCodeName.
        ''' </summary>
        Private _FriendlyName As BrailleString
        ReadOnly Property FriendlyName As BrailleString
            Get
                If _FriendlyName Is Nothing Then
                    Return BrailleCodeName
                Else
                    Return _FriendlyName
                End If
            End Get
        End Property
        ''' <summary>
        ''' Prefix and postfix are copied verbatim from the InnerText of their XML elements and are
        ''' not interpreted in this class.
        ''' </summary>
        Public ComputerBraillePrefix As String
        Public ComputerBraillePostfix As String

        Public CultureName As BrailleString
        ''' <summary>
        ''' LCID, Context, TwoLetterISOLanguageName, MajorLanguageName and IsInvariantCulture all
        ''' read through this field, so they fail if it is Nothing; Create returns no object whose
        ''' BrlCuID is Nothing.
        ''' </summary>
        Public BrlCuID As BrailleCultureID
        Public ReadOnly Property LCID As Integer
            Get
                Return BrlCuID.LCID
            End Get
        End Property
        Public ReadOnly Property Context As enContext
            Get
                Return BrlCuID.Context
            End Get
        End Property

        ''' <summary>
        ''' Set once by Create: forced True for a print context, otherwise True only when the
        ''' matching delegate was supplied; DoesIndexes needs both indexed delegates.
        ''' </summary>
        Public CanContract As Boolean
        Public CanDecontract As Boolean
        Public DoesIndexes As Boolean
        ''' <summary>
        ''' Create starts every object at Dots8 and changes it only when the Width element text is
        ''' exactly "6-dot".
        ''' </summary>
        Public DotWidth As enDotWidths
        ''' <summary>
        ''' Set by the SuitableTechReading and SuitableTechWriting marker elements, or forced True
        ''' for a print context.
        ''' </summary>
        Private TechReading As Boolean
        Private TechWriting As Boolean
        ''' <summary>
        ''' Default property, so callers can write code(enSuitabilities.forWriting); an enum value
        ''' outside the four cases returns False.
        ''' </summary>
        Default Public Shadows ReadOnly Property Suitability(ByVal s As enSuitabilities) As Boolean
            Get
                Dim result As Boolean = False
                Select Case s
                    Case enSuitabilities.forReading
                        result = IsSuitableForReading()
                    Case enSuitabilities.forWriting
                        result = IsSuitableForWriting()
                    Case enSuitabilities.forTechReading
                        result = TechReading
                    Case enSuitabilities.forTechWriting
                        result = TechWriting
                End Select
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Starts True and is cleared only by a NotSuitableForWriting element; IsSuitableForWriting
        ''' also requires CanDecontract.
        ''' </summary>
        Private SuitableForWriting As Boolean
        ''' <summary>
        ''' Each delegate below is stored once by Create and may be Nothing; every wrapper method
        ''' tests its delegate before calling and supplies a fallback result.
        ''' </summary>
        Public Delegate Function fnContract(ByVal PrintText As String, ByVal RequestedBrlCuID As BrailleCultureID) As BrailleString
        Private _Contract As fnContract
        Public Delegate Function fnDecontract(ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID) As BrailleString
        Private _Decontract As fnDecontract
        ''' <summary>
        ''' The indexed forms return position maps and an adjusted cursor through ByRef arguments,
        ''' so the caller's variables are replaced in place.
        ''' </summary>
        Public Delegate Function fnContractWithIndexes(ByVal PrintText As String, ByVal RequestedBrlCuID As BrailleCultureID, ByVal typeform As Byte(), ByRef outputPos As Int32(), ByRef inputPos As Int32(), ByRef cursorPos As Int32, ByVal mode As Int32) As BrailleString
        Private _ContractWithIndexes As fnContractWithIndexes
        Public Delegate Function fnDecontractWithIndexes(ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID, ByRef typeform As Byte(), ByRef outputPos As Int32(), ByRef inputPos As Int32(), ByRef cursorPos As Int32, ByVal mode As Int32) As BrailleString
        Private _DecontractWithIndexes As fnDecontractWithIndexes
        Public Delegate Function fnSpellBraille(ByVal BrailleWord As String, ByVal BrlCuID As BrailleCultureID, ByVal cursor As Int32) As BrailleString
        Private _SpellBraille As fnSpellBraille
        Public Delegate Function fnUnicodeBrailleToAsciiBraille(ByVal unicodeString As String, ByVal BrlCuID As BrailleCultureID, ByVal upperCase As Boolean, ByVal uppercaseExt As Boolean) As String
        Private _UnicodeBrailleToAsciiBraille As fnUnicodeBrailleToAsciiBraille
        Public Delegate Function fnAsciiBrailleToUnicodeBraille(ByVal AbString As String, ByVal BrlCuID As BrailleCultureID) As String
        Private _AsciiBrailleToUnicodeBraille As fnAsciiBrailleToUnicodeBraille
        Public Delegate Function fnCanContractString(ByVal AbString As String, ByVal BrlCuID As BrailleCultureID, ByVal purpose As enBraillePurposes) As Boolean
        Private _CanContractString As fnCanContractString
        Public Delegate Function fnIsSentenceEnd(ByVal word As String) As Int32
        Private _IsSentenceEnd As fnIsSentenceEnd
        Public Delegate Function fnParseBeforeContract(ByVal UncontractedText As String) As String
        Private _ParseBeforeContract As fnParseBeforeContract
        Public Delegate Function fnCorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
        Private _CorrectNumericString As fnCorrectNumericString
        Public Delegate Function fnCorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
        Private _CorrectAutocapitalString As fnCorrectAutocapitalString


        ''' <summary>
        ''' Private so that objects come only from Create, which validates the XML and registers the
        ''' result.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Builds an XML fragment that names the code from the language item and lists the
        ''' two-letter code under all four default elements; CultureApplicableToMachine later
        ''' accepts those only when the code matches the machine culture. Create's Select Case has
        ''' no branch for Favourite, so that element is skipped there. No delegates are passed, so
        ''' Create returns an object only for a print context and otherwise logs and returns
        ''' Nothing. Unlike the LCID overload, this one does not add the result to AllBrailleCodes.
        ''' </summary>
        Friend Shared Function CreateComputerBrailleTranslator(ByVal languageInfo As BrailleServices.languageItem) As BrailleCodeObject
            Dim brlCoding As String = _
                "<WriteDef>" & languageInfo.twoLetterCode & "</WriteDef>" _
                & "<ReadDef>" & languageInfo.twoLetterCode & "</ReadDef>" _
                & "<G0WriteDef>" & languageInfo.twoLetterCode & "</G0WriteDef>" _
                & "<G0ReadDef>" & languageInfo.twoLetterCode & "</G0ReadDef>"
            If languageInfo.twoLetterCode = Config.CultureInfo.TwoLetterISOLanguageName Then
                brlCoding &= "<Favourite>" _
                            & "<Machine>" & languageInfo.twoLetterCode & "</Machine>" _
                            & "<Name Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</Name>" _
                            & "</Favourite>"
            End If
            Return BrailleCodeObject.Create( _
                "<TranslatorName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & " (" & languageInfo.languageName & ")</TranslatorName>" _
                & "<BrailleCodeName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</BrailleCodeName>" _
                & "<CultureName Language=""" & Config.DeviceLanguage.ToString & """>" & languageInfo.languageName & "</CultureName>" _
                & "<ISOlanguage>" & languageInfo.twoLetterCode & "</ISOlanguage>" _
                & "<Width>8-dot</Width>" _
                & brlCoding)
        End Function
        Friend Shared Function CreateComputerBrailleTranslator(ByVal LCID As Int32) As BrailleCodeObject
            Dim BrlCuID As New BrailleCultureID(LCID, enBrailleCodes.unicode)
            Dim retVal As BrailleCodeObject = BrailleCodeObject.Create( _
                "<TranslatorName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & " (" & BrlCuID.MajorLanguageName & ")</TranslatorName>" _
                & "<BrailleCodeName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</BrailleCodeName>" _
                & "<CultureName Language=""" & Config.DeviceLanguage.ToString & """>" & BrlCuID.MajorLanguageName & "</CultureName>" _
                & "<ISOlanguage>" & BrlCuID.TwoLetterISOLanguageName & "</ISOlanguage>" _
                & "<Width>8-dot</Width>", _
                BrlCuID)
            ' Registration happens only on success; the list is re-sorted with CompareTo after
            ' each add, so the machine's language stays at the front.
            If Not retVal Is Nothing Then
                retVal.BrlCuID = BrlCuID
                BrailleServices.AllBrailleCodes.Add(retVal)
                BrailleServices.AllBrailleCodes.Sort()
                BrailleServices.LanguageList.Add(retVal.TwoLetterISOLanguageName, retVal.MajorLanguageName)
            End If
            Return retVal
        End Function
        ''' <summary>
        ''' Chooses among repeated name elements. The first one is always taken. A later name
        ''' replaces it when that name's LCID equals NeutralSystemLCID(), or when the current name
        ''' does not have that LCID and the new one is English. Example with that LCID being German
        ''' and elements in fr, en, de order: fr is taken, en replaces it, then de replaces en.
        ''' </summary>
        Private Shared Sub xlatorSetName(ByRef name As BrailleString, ByVal n As XmlNode)
            Dim newName As New BrailleString(n.InnerText, Helpers.getLanguageAttribute(n))
            If name Is Nothing OrElse _
                newName.LCID = BrailleServices.NeutralSystemLCID() Then
                name = newName
            ElseIf Not name.LCID = BrailleServices.NeutralSystemLCID() AndAlso newName.BrlCuID.TwoLetterISOLanguageName = "en" Then
                name = newName
            End If
        End Sub
        Public Shared Function Create(ByVal TransDetails As String, _
                                        Optional ByVal ipBrlCuID As BrailleCultureID = Nothing, _
                                        Optional ByVal FN_Contract As fnContract = Nothing, _
                                        Optional ByVal FN_Decontract As fnDecontract = Nothing, _
                                        Optional ByVal FN_ContractWithIndexes As fnContractWithIndexes = Nothing, _
                                        Optional ByVal FN_DecontractWithIndexes As fnDecontractWithIndexes = Nothing, _
                                        Optional ByVal FN_SpellBraille As fnSpellBraille = Nothing, _
                                        Optional ByVal FN_AsciiBrailleToUnicodeBraille As fnAsciiBrailleToUnicodeBraille = Nothing, _
                                        Optional ByVal FN_UnicodeBrailleToAsciiBraille As fnUnicodeBrailleToAsciiBraille = Nothing, _
                                        Optional ByVal FN_CanContractString As fnCanContractString = Nothing, _
                                        Optional ByVal FN_IsSentenceEnd As fnIsSentenceEnd = Nothing, _
                                        Optional ByVal FN_ParseBeforeContract As fnParseBeforeContract = Nothing, _
                                        Optional ByVal FN_CorrectNumericString As fnCorrectNumericString = Nothing, _
                                        Optional ByVal FN_CorrectAutocapitalString As fnCorrectAutocapitalString = Nothing _
                                       ) As BrailleCodeObject
            ' Defaults that the XML may override: eight dots, no technical suitability, suitable
            ' for writing, and no default role.
            Dim newTranslator As New BrailleCodeObject
            If ipBrlCuID Is Nothing Then
                newTranslator.BrlCuID = Nothing
            Else
                newTranslator.BrlCuID = ipBrlCuID.clone
            End If
            newTranslator.DotWidth = enDotWidths.Dots8
            newTranslator.TechReading = False
            newTranslator.TechWriting = False
            newTranslator.SuitableForWriting = True
            Dim default_reading As Boolean = False
            Dim default_writing As Boolean = False
            Dim default_G0_reading As Boolean = False
            Dim default_G0_writing As Boolean = False
            ' Any exception, such as malformed XML or an unknown culture name in ISOlanguage, is
            ' logged and ends parsing; the fields set so far are kept, and the checks after the
            ' Try decide whether an object is returned.
            Try
                Dim xmlDoc As New XmlDocument
                ' The <BC> wrapper lets callers pass a root-less list of sibling elements. Only
                ' direct children are walked, and unknown element names fall through the Select
                ' Case unchanged.
                xmlDoc.LoadXml("<BC>" & TransDetails & "</BC>")
                Dim xmlNode As XmlNode = xmlDoc.FirstChild
                xmlNode = xmlNode.FirstChild
                While xmlNode IsNot Nothing
                    Dim fieldName As String = xmlNode.Name
                    Select Case fieldName
                        Case "ReadDef"
                            ' The four *Def elements only set local flags here; registration in
                            ' the BrailleServices dictionaries waits until validation has passed.
                            If CultureApplicableToMachine(xmlNode) Then
                                default_reading = True
                            End If
                        Case "WriteDef"
                            If CultureApplicableToMachine(xmlNode) Then
                                default_writing = True
                            End If
                        Case "G0ReadDef"
                            If CultureApplicableToMachine(xmlNode) Then
                                default_G0_reading = True
                            End If
                        Case "G0WriteDef"
                            If CultureApplicableToMachine(xmlNode) Then
                                default_G0_writing = True
                            End If
                        Case "TranslatorName"
                            xlatorSetName(newTranslator.TranslatorName, xmlNode)
                        Case "CultureName"
                            xlatorSetName(newTranslator.CultureName, xmlNode)
                        Case "BrailleCodeName"
                            xlatorSetName(newTranslator.BrailleCodeName, xmlNode)
                        Case "FriendlyName"
                            xlatorSetName(newTranslator._FriendlyName, xmlNode)
                        Case "ComputerBraillePrefix"
                            newTranslator.ComputerBraillePrefix = xmlNode.InnerText
                        Case "ComputerBraillePostfix"
                            newTranslator.ComputerBraillePostfix = xmlNode.InnerText
                        Case "ISOlanguage"
                            ' An ISOlanguage element overrides any ipBrlCuID and always uses
                            ' enBrailleCodes.unicode; new CultureInfo throws for an unrecognised
                            ' name, which lands in the outer Catch.
                            Dim ci As New Globalization.CultureInfo(xmlNode.InnerText)
                            newTranslator.BrlCuID = New BrailleCultureID(ci.LCID, enBrailleCodes.unicode)
                        Case "Width"
                            If xmlNode.InnerText = "6-dot" Then
                                newTranslator.DotWidth = enDotWidths.Dots6
                            End If
                        ' These three elements act as markers: their presence alone counts, and
                        ' their text is not read.
                        Case "NotSuitableForWriting"
                            newTranslator.SuitableForWriting = False
                        Case "SuitableTechReading"
                            newTranslator.TechReading = True
                        Case "SuitableTechWriting"
                            newTranslator.TechWriting = True
                    End Select
                    xmlNode = xmlNode.NextSibling
                End While
            Catch ex As Exception
                err_file.write("Exception in Braille Translator XML", False)
            End Try

            ' Checks run in this order: translator name, then culture and code names, then
            ' culture; each failure is logged and yields Nothing.
            If newTranslator.TranslatorName Is Nothing Then
                err_file.write("Braille Translator error: Attempt to create unnamed Braille Translator", False)
                Return Nothing
            ElseIf newTranslator.CultureName Is Nothing OrElse newTranslator.BrailleCodeName Is Nothing Then
                err_file.write("Braille Translator error: No Culture Name or Braille Code Name specified for " & newTranslator.TranslatorName.content, False)
                Return Nothing
            ElseIf newTranslator.BrlCuID Is Nothing Then
                err_file.write("Braille Translator error: No Braille Culture specified for " & newTranslator.TranslatorName.content, False)
                Return Nothing
            Else
                ' For a print context all capabilities are forced on and the delegate check below
                ' is skipped, so a print code needs no delegates.
                If newTranslator.Context = enContext.print Then
                    newTranslator.CanContract = True
                    newTranslator.CanDecontract = True
                    newTranslator.DoesIndexes = True
                    newTranslator.TechReading = True
                    newTranslator.TechWriting = True
                Else
                    ' Other contexts need at least one of the four translation delegates;
                    ' spelling, conversion and correction delegates alone do not count.
                    If FN_Contract Is Nothing AndAlso _
                        FN_Decontract Is Nothing AndAlso _
                        FN_ContractWithIndexes Is Nothing AndAlso _
                        FN_DecontractWithIndexes Is Nothing Then
                        err_file.write("Braille Translator error: " & newTranslator.TranslatorName.content & " does not provide any translation functions", False)
                        Return Nothing
                    End If
                    newTranslator.CanContract = Not (FN_Contract Is Nothing)
                    newTranslator.CanDecontract = Not (FN_Decontract Is Nothing)
                    newTranslator.DoesIndexes = Not (FN_ContractWithIndexes Is Nothing OrElse FN_DecontractWithIndexes Is Nothing)
                End If
                ' Delegates are stored for both contexts, including Nothing values, which the
                ' wrapper methods below test.
                newTranslator._Contract = FN_Contract
                newTranslator._Decontract = FN_Decontract
                newTranslator._ContractWithIndexes = FN_ContractWithIndexes
                newTranslator._DecontractWithIndexes = FN_DecontractWithIndexes
                newTranslator._SpellBraille = FN_SpellBraille
                newTranslator._AsciiBrailleToUnicodeBraille = FN_AsciiBrailleToUnicodeBraille
                newTranslator._UnicodeBrailleToAsciiBraille = FN_UnicodeBrailleToAsciiBraille
                newTranslator._CanContractString = FN_CanContractString
                newTranslator._IsSentenceEnd = FN_IsSentenceEnd
                newTranslator._ParseBeforeContract = FN_ParseBeforeContract
                newTranslator._CorrectNumericString = FN_CorrectNumericString
                newTranslator._CorrectAutocapitalString = FN_CorrectAutocapitalString
                ' Registration is a side effect of Create and is keyed by the two-letter language
                ' name, so each successful call changes shared BrailleServices state.
                If default_reading Then
                    BrailleServices.ReadingDefaultCodes.Add(newTranslator.TwoLetterISOLanguageName, newTranslator)
                End If
                If default_writing Then
                    BrailleServices.WritingDefaultCodes.Add(newTranslator.TwoLetterISOLanguageName, newTranslator)
                End If
                If default_G0_reading Then
                    BrailleServices.TechnicalReadingDefaultCodes.Add(newTranslator.TwoLetterISOLanguageName, newTranslator)
                End If
                If default_G0_writing Then
                    BrailleServices.TechnicalWritingDefaultCodes.Add(newTranslator.TwoLetterISOLanguageName, newTranslator)
                End If
                ' Same condition as SupportsBRF; the two must be kept in step.
                If newTranslator.Context = enContext.braille AndAlso _
                    newTranslator.CanContract AndAlso _
                    newTranslator.CanDecontract AndAlso _
                    Not newTranslator._AsciiBrailleToUnicodeBraille Is Nothing AndAlso _
                    Not newTranslator._UnicodeBrailleToAsciiBraille Is Nothing Then
                    BrailleServices.BRFlcids.Add(newTranslator.LCID)
                End If
                Return newTranslator
            End If
        End Function
        ''' <summary>
        ''' Decides whether a *Def element applies to this machine. An AllExcept attribute that is
        ''' empty or "true" inverts the match, and "all" (or empty text) becomes the invariant
        ''' culture, LCID 127, which always applies. A neutral culture is compared with the parent
        ''' of a specific machine culture. Example: machine en-US (1033), text "en" gives neutral 9
        ''' and parent 9, so the element matches; with AllExcept="true" it does not, while "fr" with
        ''' AllExcept does. Any exception, such as an unknown name, yields False.
        ''' </summary>
        Private Shared Function CultureApplicableToMachine(ByVal n As XmlNode) As Boolean
            Dim result As Boolean = False
            Try
                Dim AllCultures As Boolean = False
                Dim getallExceptAttr As XmlAttribute = Nothing
                If Not n.Attributes Is Nothing Then
                    getallExceptAttr = n.Attributes("AllExcept")
                End If
                If Not getallExceptAttr Is Nothing Then
                    If getallExceptAttr.InnerText Is Nothing OrElse _
                        getallExceptAttr.InnerText.ToLower = "true" Then
                        AllCultures = True
                    End If
                End If

                Dim lang As String = n.InnerText
                If lang = "all" Then
                    lang = ""
                End If
                Dim ci As Globalization.CultureInfo = Nothing
                Try
                    ci = New Globalization.CultureInfo(lang)
                Catch ex As Exception
                    Throw
                End Try
                Dim sysci As Globalization.CultureInfo = Config.CultureInfo
                Dim LCID As Int32
                ' Non-short-circuit And is harmless here because both operands are plain property
                ' reads.
                If ci.IsNeutralCulture And Not sysci.IsNeutralCulture Then
                    LCID = sysci.Parent.LCID
                Else
                    LCID = sysci.LCID
                End If
                If ci.LCID = 127 OrElse (Not AllCultures And ci.LCID = LCID) OrElse _
                    (AllCultures And Not (ci.LCID = LCID)) Then
                    result = True
                Else
                    result = False
                End If
            Catch ex As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Performs no translation: it wraps the print text in a BrailleString tagged with the
        ''' print version of the requested culture.
        ''' </summary>
        Private Function G0Contract(ByVal PrintText As String, ByVal RequestedBrlID As BrailleCultureID, ByVal ConvertG0 As Boolean) As BrailleString
            Dim BrailleSrc As New BrailleString(PrintText, RequestedBrlID.PrintVersion)
            Return BrailleSrc
        End Function

        ''' <summary>
        ''' Fallback chain: the plain delegate, then the indexed path with default position
        ''' arguments, then an untranslated G0Contract copy; ConvertG0 reaches only the last two.
        ''' </summary>
        Public Shadows Function Contract(ByVal PrintText As String, ByVal ConvertG0 As Boolean) As BrailleString
            If Not _Contract Is Nothing Then
                Return _Contract(PrintText, BrlCuID)
            ElseIf Not _ContractWithIndexes Is Nothing Then
                Return ContractWithIndexes(PrintText, ConvertG0)
            Else
                Return G0Contract(PrintText, BrlCuID, ConvertG0)
            End If
        End Function
        ''' <summary>
        ''' Fallback chain mirrors Contract; with neither delegate the braille text is returned
        ''' unchanged, tagged with this object's culture.
        ''' </summary>
        Public Function Decontract(ByVal BrailleText As String) As BrailleString
            If Not _Decontract Is Nothing Then
                Return _Decontract(BrailleText, BrlCuID)
            ElseIf Not _DecontractWithIndexes Is Nothing Then
                Return DecontractWithIndexes(BrailleText, BrlCuID)
            Else
                Return New BrailleString(BrailleText, BrlCuID)
            End If
        End Function
        ''' <summary>
        ''' Builds an approximate index map of length input+1 by aligning spaces. Characters inside
        ''' a word map to the start of the matching output word, and the final slot maps to the
        ''' output length. Example: input "ab cd" and output "xy z" give [0,0,2,3,3,4]. Empty input
        ''' returns Nothing; empty output returns all zeros.
        ''' </summary>
        Private Shared Function fillPosArray(ByVal inputString As String, ByVal outputString As String) As Int32()
            If String.IsNullOrEmpty(inputString) Then
                Return Nothing
            Else
                Dim result(inputString.Length) As Int32
                If String.IsNullOrEmpty(outputString) Then
                    Return result
                Else
                    Dim pos1 As Int32 = 0
                    Dim pos2 As Int32 = 0
                    Do
                        result(pos1) = pos2
                        pos1 += 1
                        If pos1 > inputString.Length Then
                            Exit Do
                        ElseIf pos1 < inputString.Length AndAlso inputString(pos1) = " "c Then
                            If pos2 < outputString.Length AndAlso outputString(pos2) <> " "c Then
                                While pos2 < outputString.Length AndAlso outputString(pos2) <> " "c
                                    pos2 += 1
                                End While
                            ElseIf pos2 + 1 < outputString.Length AndAlso outputString(pos2 + 1) = " "c Then
                                pos2 += 1
                            End If
                        ElseIf pos1 >= inputString.Length Then
                            pos2 = outputString.Length
                        Else
                            While pos2 < outputString.Length AndAlso outputString(pos2) = " "c
                                pos2 += 1
                            End While
                        End If
                    Loop
                    Return result
                End If
            End If
        End Function
        ''' <summary>
        ''' With an indexed delegate, every argument including TypeForm and Mode is passed through.
        ''' Otherwise _Contract still receives the original PrintText, and position maps are built
        ''' between the parsed text and the braille result. CursorPosition must lie in
        ''' 0..parsedText.Length to index OutputPositions. With neither delegate the ByRef arguments
        ''' are left as passed.
        ''' </summary>
        Public Shadows Function ContractWithIndexes(ByVal PrintText As String, ByVal ConvertG0 As Boolean, Optional ByRef OutputPositions As Int32() = Nothing, Optional ByRef InputPositions As Int32() = Nothing, Optional ByRef CursorPosition As Int32 = 0, Optional ByVal TypeForm As Byte() = Nothing, Optional ByVal Mode As Int32 = 0) As BrailleString
            If _ContractWithIndexes Is Nothing Then
                If Not _Contract Is Nothing Then
                    Dim brlStr As BrailleString = _Contract(PrintText, BrlCuID)
                    Dim parsedText As String
                    If Not _ParseBeforeContract Is Nothing Then
                        parsedText = _ParseBeforeContract(PrintText)
                    Else
                        parsedText = PrintText
                    End If
                    OutputPositions = fillPosArray(parsedText, brlStr.content)
                    InputPositions = fillPosArray(brlStr.content, parsedText)
                    If Not OutputPositions Is Nothing Then
                        CursorPosition = OutputPositions(CursorPosition)
                    End If
                    Return brlStr
                Else
                    Return G0Contract(PrintText, BrlCuID, ConvertG0)
                End If
            Else
                Return _ContractWithIndexes(PrintText, BrlCuID, TypeForm, OutputPositions, InputPositions, CursorPosition, Mode)
            End If
        End Function
        ''' <summary>
        ''' Works like ContractWithIndexes but uses the caller's BrlID instead of this object's
        ''' culture; _ParseBeforeContract is applied to the decontracted print text before the maps
        ''' are built. With neither delegate the braille is returned unchanged and the positions are
        ''' untouched.
        ''' </summary>
        Public Shadows Function DecontractWithIndexes(ByVal BrailleText As String, _
                        ByVal BrlID As BrailleCultureID, _
                        Optional ByRef OutputPositions As Int32() = Nothing, _
                        Optional ByRef InputPositions As Int32() = Nothing, _
                        Optional ByRef CursorPosition As Int32 = 0, _
                        Optional ByRef TypeForm As Byte() = Nothing, _
                        Optional ByVal Mode As Int32 = 0 _
                            ) As BrailleString
            If _DecontractWithIndexes Is Nothing Then
                If Not _Decontract Is Nothing Then
                    Dim printStr As BrailleString = _Decontract(BrailleText, BrlID)
                    Dim parsedText As String
                    If Not _ParseBeforeContract Is Nothing Then
                        parsedText = _ParseBeforeContract(printStr.content)
                    Else
                        parsedText = printStr.content
                    End If
                    OutputPositions = fillPosArray(BrailleText, parsedText)
                    InputPositions = fillPosArray(parsedText, BrailleText)
                    If Not OutputPositions Is Nothing Then
                        CursorPosition = OutputPositions(CursorPosition)
                    End If
                    Return printStr
                Else
                    Return New BrailleString(BrailleText, BrlID)
                End If
            Else
                Return _DecontractWithIndexes(BrailleText, BrlID, TypeForm, OutputPositions, InputPositions, CursorPosition, Mode)
            End If
        End Function
        ''' <summary>
        ''' Writing needs both a decontraction path and the absence of a NotSuitableForWriting
        ''' element; reading below needs only CanContract.
        ''' </summary>
        Public Function IsSuitableForWriting() As Boolean
            Return CanDecontract And SuitableForWriting
        End Function
        Public Function IsSuitableForReading() As Boolean
            Return CanContract
        End Function
        ''' <summary>
        ''' Returns Nothing when no spelling delegate exists, so callers must test the result.
        ''' </summary>
        Public Function SpellBraille(ByVal BrailleWord As String, ByVal BrlCuID As BrailleCultureID, ByVal Cursor As Int32) As BrailleString
            If _SpellBraille Is Nothing Then
                Return Nothing
            Else
                Return _SpellBraille(BrailleWord, BrlCuID, Cursor)
            End If
        End Function
        ''' <summary>
        ''' Returns the input unchanged when no converter was supplied; UnicodeBrailleToAsciiBraille
        ''' below does the same.
        ''' </summary>
        Public Function AsciiBrailleToUnicodeBraille(ByVal AsciiString As String) As String
            If _AsciiBrailleToUnicodeBraille Is Nothing Then
                Return AsciiString
            Else
                Return _AsciiBrailleToUnicodeBraille(AsciiString, BrlCuID)
            End If
        End Function
        Public Function UnicodeBrailleToAsciiBraille(ByVal UnicodeString As String, ByVal settings As BRFparameters) As String
            If _UnicodeBrailleToAsciiBraille Is Nothing Then
                Return UnicodeString
            Else
                Return _UnicodeBrailleToAsciiBraille(UnicodeString, BrlCuID, _
                                settings.usesUpperCaseCodes, _
                                settings.usesUpperExtCodes)
            End If
        End Function
        ''' <summary>
        ''' Same test that Create uses when adding to BRFlcids: braille context, both directions,
        ''' and both conversion delegates.
        ''' </summary>
        Public Function SupportsBRF() As Boolean
            Return (Me.Context = enContext.braille AndAlso _
                Me.CanContract AndAlso _
                Me.CanDecontract AndAlso _
                Not _UnicodeBrailleToAsciiBraille Is Nothing AndAlso _
                Not _AsciiBrailleToUnicodeBraille Is Nothing)
        End Function
        ''' <summary>
        ''' May return Nothing when the code supplied no sentence-end delegate.
        ''' </summary>
        Friend Function GetIsSentenceEndFunction() As fnIsSentenceEnd
            Return _IsSentenceEnd
        End Function
        ''' <summary>
        ''' Without a checker, every string is treated as suitable.
        ''' </summary>
        Public Function IsSuitableForString(ByVal str As String, ByVal purpose As enBraillePurposes) As Boolean
            If _CanContractString Is Nothing Then
                Return True
            Else
                Return _CanContractString(str, BrlCuID, purpose)
            End If
        End Function
        ''' <summary>
        ''' Both correction wrappers return False when no delegate exists; otherwise the delegate's
        ''' result is returned as is.
        ''' </summary>
        Public Function CorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
            If Not _CorrectNumericString Is Nothing Then
                Return _CorrectNumericString(BrlStr)
            Else
                Return False
            End If
        End Function
        Public Function CorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
            If Not _CorrectAutocapitalString Is Nothing Then
                Return _CorrectAutocapitalString(BrlStr, capOption)
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' U+00A0 no-break space, shared by all instances.
        ''' </summary>
        Public Shared bridgeWhitespace As Char = ChrW(160)
        ''' <summary>
        ''' Converts the TranslatorName through BrailleString's conversion to String.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return CStr(TranslatorName)
        End Function

        ''' <summary>
        ''' These culture properties read BrlCuID, which Create guarantees is set on every object it
        ''' returns.
        ''' </summary>
        Public ReadOnly Property TwoLetterISOLanguageName() As String
            Get
                Return BrlCuID.TwoLetterISOLanguageName
            End Get
        End Property
        Public ReadOnly Property MajorLanguageName() As String
            Get
                Return BrlCuID.MajorLanguageName
            End Get
        End Property
        Public ReadOnly Property IsInvariantCulture() As Boolean
            Get
                Return BrlCuID.IsInvariantCulture
            End Get
        End Property

        ''' <summary>
        ''' Equality uses only the TranslatorName text, so two codes with the same name but
        ''' different cultures compare equal. An object with no name text is unequal even to itself,
        ''' while two Nothing references are equal.
        ''' </summary>
        Public Shared Operator =(ByVal t1 As BrailleCodeObject, ByVal t2 As BrailleCodeObject) As Boolean
            If t1 Is Nothing AndAlso Not t2 Is Nothing Then
                Return False
            ElseIf Not t1 Is Nothing AndAlso t2 Is Nothing Then
                Return False
            ElseIf t1 Is Nothing AndAlso t2 Is Nothing Then
                Return True
            ElseIf t1.TranslatorName Is Nothing OrElse t1.TranslatorName.content Is Nothing OrElse t2.TranslatorName Is Nothing OrElse t2.TranslatorName.content Is Nothing Then
                Return False
            Else
                Return t1.TranslatorName.content = t2.TranslatorName.content
            End If
        End Operator
        Public Shared Operator <>(ByVal t1 As BrailleCodeObject, ByVal t2 As BrailleCodeObject) As Boolean
            Return Not (t1 = t2)
        End Operator



        ''' <summary>
        ''' Implements IBrailleString by returning a clone of the translator name, whatever
        ''' forSpeech is.
        ''' </summary>
        Private ReadOnly Property Content(ByVal forSpeech As Boolean) As BrailleString Implements IBrailleString.Content
            Get
                Return TranslatorName.clone
            End Get
        End Property
        ''' <summary>
        ''' Both flags are constants: the name counts as system text and its case is not retained.
        ''' </summary>
        Public ReadOnly Property IsSystemText As Boolean Implements IBrailleString.IsSystemText
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property RetainCase As Boolean Implements IBrailleString.RetainCase
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Ordering used by AllBrailleCodes.Sort: Nothing sorts first. Within one language, codes
        ''' sort by LCID and then by name. Across languages, the machine's language comes first and
        ''' the rest follow by two-letter code. Example with a German machine: de precedes en, and
        ''' en precedes fr.
        ''' </summary>
        Public Function CompareTo(ByVal other As BrailleCodeObject) As Integer Implements IComparable(Of BrailleCodeObject).CompareTo
            If other Is Nothing Then
                Return 1
            End If
            If other.TwoLetterISOLanguageName = TwoLetterISOLanguageName Then
                If LCID <> other.LCID Then
                    Return LCID.CompareTo(other.LCID)
                End If
                Return TranslatorName.CompareTo(other.TranslatorName)
            ElseIf TwoLetterISOLanguageName = Config.CultureInfo.TwoLetterISOLanguageName Then
                Return -1
            ElseIf other.TwoLetterISOLanguageName = Config.CultureInfo.TwoLetterISOLanguageName Then
                Return 1
            Else
                Return TwoLetterISOLanguageName.CompareTo(other.TwoLetterISOLanguageName)
            End If
        End Function

    End Class
End Namespace
