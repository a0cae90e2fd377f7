' Finds braille grade-two translator plug-ins, orders them and routes contraction calls to the
' selected one. init loads every ntGrade2*.dll in the local path and collects the GradeTwo objects
' each returns. It sorts them by the device language's favourite list and selects the saved
' translator, or else the first. Contract passes through a cache of the 20 most recent results,
' while Decontract and ParseBeforeContract forward directly; with no translator selected every
' call returns its input.
Imports System.IO
Imports System.Reflection
Friend Class clsGrade2Translator
    Friend Shared ActualTranslator As GradeTwo
    Friend Shared AvailableTranslators As List(Of GradeTwo)

#Region "regular"
    ''' <summary>
    ''' Parallel lists with matching indexes caching up to 20 recent contractions. They are valid
    ''' only for LastCTranslator and the output form LastCUnicode.
    ''' </summary>
    Private Shared LastCTranslator As GradeTwo = Nothing
    Private Shared LastCUnicode As Boolean = False
    Private Shared LastCOrigWords As New ArrayList
    Private Shared LastCTranslWords As New ArrayList

    ''' <summary>
    ''' With no translator selected, all three capability queries report False.
    ''' </summary>
    Friend Shared Function CanContract() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.canContract
    End Function
    Friend Shared Function CanDecontract() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.canDecontract
    End Function
    Friend Shared Function DecontractWholeWordsOnly() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.DecontractWholeWordsOnly
    End Function
    Public Shared Function Contract(ByVal UncontractedText As String, ByVal OutputBrailleUnicode As Boolean) As String
        If ActualTranslator Is Nothing Then Return UncontractedText

        Dim ctext As String = ""
        ' Unicode braille and the translator's text don't share the cache: the other form starts it anew.
        If OutputBrailleUnicode <> LastCUnicode Then LastCTranslator = Nothing : LastCUnicode = OutputBrailleUnicode
        ' A cache hit skips the translator. On a miss, an empty result counts as failure and the
        ' input is used instead, and that fallback is cached as well.
        If Not CheckLastContractedWords(ActualTranslator, UncontractedText, ctext) Then
            ctext = ActualTranslator.DoContract(UncontractedText, OutputBrailleUnicode)
            If ctext = "" Then 'Fehler beim Kürzen
                ctext = UncontractedText
            End If
        End If
        ' Re-adding a hit moves it to the end of the lists, so the entry dropped is always the
        ' least recently used.
        RememberContraction(ActualTranslator, UncontractedText, ctext)

        Return ctext
    End Function

    Public Shared Function Decontract(ByVal ContractedText As String) As String
        If ActualTranslator Is Nothing Then Return ContractedText
        Return ActualTranslator.DoDecontract(ContractedText)
    End Function

    Public Shared Function ParseBeforeContract(ByVal UncontractedText As String) As String
        If ActualTranslator Is Nothing Then Return UncontractedText
        Return ActualTranslator.DoParse(UncontractedText)
    End Function

    ''' <summary>
    ''' Misses whenever the translator differs from the cached one, which includes after the output
    ''' form has changed. On a hit the pair is removed so RememberContraction can append it again.
    ''' </summary>
    Private Shared Function CheckLastContractedWords(ByVal translator As GradeTwo, ByVal UncontractedText As String, ByRef ContractedText As String) As Boolean
        If translator IsNot LastCTranslator Then
            Return False
        End If

        Dim i As Integer = 0
        For Each OrigWord As String In LastCOrigWords
            If OrigWord = UncontractedText Then
                ContractedText = LastCTranslWords(i)
                LastCOrigWords.RemoveAt(i)
                LastCTranslWords.RemoveAt(i)
                Return True
            End If
            i += 1
        Next
        Return False
    End Function

    Private Shared Sub RememberContraction(ByVal translator As GradeTwo, ByVal UncontractedText As String, ByVal ContractedText As String)
        If translator IsNot LastCTranslator Then
            LastCTranslator = translator
            LastCOrigWords.Clear()
            LastCTranslWords.Clear()
        End If

        LastCOrigWords.Add(UncontractedText)
        LastCTranslWords.Add(ContractedText)
        ' Keeps 20 entries: adding the 21st drops index 0 from both lists.
        If LastCOrigWords.Count > 20 Then
            LastCOrigWords.RemoveAt(0)
            LastCTranslWords.RemoveAt(0)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' An already selected translator survives a repeated init. Otherwise the saved editor name is
    ''' tried, then the first in sorted order; with no plug-ins found, ActualTranslator stays
    ''' Nothing.
    ''' </summary>
    Friend Shared Sub init()
        AvailableTranslators = New List(Of GradeTwo)
        Dim di As New DirectoryInfo(Strings.Pathes.Local)
        LoadTransInDir(di, "ntGrade2*.dll")
        SortTranslators()

        If ActualTranslator Is Nothing Then
            SelectTranslator(EditorSettings.Translator)
        End If
        If ActualTranslator Is Nothing AndAlso AvailableTranslators.Count > 0 Then
            ActualTranslator = AvailableTranslators(0)
        End If
    End Sub

    ''' <summary>
    ''' Needs an exact, case-sensitive name match; an unknown name leaves the current selection as
    ''' it is.
    ''' </summary>
    Friend Shared Sub SelectTranslator(ByVal name As String)
        If AvailableTranslators Is Nothing Then Return
        For Each translator As GradeTwo In AvailableTranslators
            If translator.Name = name Then
                ActualTranslator = translator
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the comma-separated favourite names for the current Config.DeviceLanguage; entries
    ''' are trimmed when used, so spaces after commas do not matter.
    ''' </summary>
    Private Shared Function GetSortString() As String
        Dim st As String = ""
        Select Case Config.DeviceLanguage
            Case 1030
                st = "Grade1 6dots DK,Grade2 6dots DK,Grade1 8dots DK,Grade2 8dots DK,English uncontracted, English contracted"
            Case 1031
                st = "Kurzschrift, English uncontracted, English contracted,USA grade 1,USA grade 2,UEB grade 1,UEB grade 2"
            Case 1033
                st = "English uncontracted, English contracted,USA grade 1,USA grade 2,UEB grade 1,UEB grade 2"
            Case 1036
                st = "Grade2 French"
        End Select
        Return st
    End Function
    ''' <summary>
    ''' Applies the same ordering as the private SortTranslators to BrailleCodeObject items, matched
    ''' by TranslatorName, and replaces the caller's list.
    ''' </summary>
    Public Shared Sub SortTranslators(ByRef translators As List(Of BrailleCoding.BrailleCodeObject))
        Dim SortTranslatorsBy As String = GetSortString()
        Dim translator As BrailleCoding.BrailleCodeObject
        Dim neueListe As New List(Of BrailleCoding.BrailleCodeObject)

        Dim Favoriten() As String = SortTranslatorsBy.Split(",")
        For Each Favorit As String In Favoriten
            Favorit = Favorit.Trim.ToLower
            For Each translator In translators
                If translator.TranslatorName.ToString.ToLower.IndexOf(Favorit) >= 0 Then
                    If Not neueListe.Contains(translator) Then
                        neueListe.Add(translator)
                    End If
                End If
            Next
        Next
        For Each translator In translators
            If Not neueListe.Contains(translator) Then
                neueListe.Add(translator)
            End If
        Next

        translators = neueListe
    End Sub
    ''' <summary>
    ''' Each favourite in turn pulls in every translator whose lowercased name contains it, and a
    ''' translator keeps the place of the first favourite it matches; the rest follow in their
    ''' loaded order. For language 1031, "USA grade 2" and "Kurzschrift DE" come out with
    ''' Kurzschrift first.
    ''' </summary>
    Private Shared Sub SortTranslators()
        Dim SortTranslatorsBy As String = GetSortString()
        Dim translator As GradeTwo
        Dim neueListe As New List(Of GradeTwo)

        Dim Favoriten() As String = SortTranslatorsBy.Split(",")
        For Each Favorit As String In Favoriten
            Favorit = Favorit.Trim.ToLower
            For Each translator In AvailableTranslators
                If translator.Name.ToLower.IndexOf(Favorit) >= 0 Then
                    If Not neueListe.Contains(translator) Then
                        neueListe.Add(translator)
                    End If
                End If
            Next
        Next
        For Each translator In AvailableTranslators
            If Not neueListe.Contains(translator) Then
                neueListe.Add(translator)
            End If
        Next

        AvailableTranslators = neueListe
    End Sub

    Private Shared Sub LoadTransInDir(ByVal di As DirectoryInfo, ByVal searchPattern As String)
        ' A missing directory or no matching files leaves the list unchanged.
        If Not di.Exists Then Return

        Dim files() As FileInfo = di.GetFiles(searchPattern)
        If files.GetLength(0) <= 0 Then Return
        '-Dateien laden ----------
        Dim Datei As FileInfo
        For Each Datei In files
            CallLoader(Datei.FullName)
        Next
    End Sub

    ''' <summary>
    ''' Looks in the first module for a type named from the module name via remove_ext plus
    ''' ".Translators", whose init must return an ArrayList; only items whose type name is GradeTwo
    ''' are kept. Any exception is swallowed, so a file that fails to load is skipped and loading
    ''' continues.
    ''' </summary>
    Private Shared Sub CallLoader(ByVal fullName As String)
        Try
            Dim Assemb As Assembly = Assembly.LoadFrom(fullName)
            Dim Modul As [Module] = Assemb.GetModules()(0)
            Dim myType As Type = Modul.GetType(Strings.Pathes.remove_ext(Modul.Name) & ".Translators")
            Dim myMethod As MethodInfo = myType.GetMethod("init")
            If myMethod IsNot Nothing Then
                Dim objClass As Object = Assemb.CreateInstance(myType.ToString)
                Dim translator As Object = myMethod.Invoke(objClass, Nothing)
                If translator.GetType.Name = "ArrayList" Then
                    For Each translator In CType(translator, ArrayList)
                        If translator.GetType.Name = "GradeTwo" Then
                            AvailableTranslators.Add(translator)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
