Imports nt.BrailleCoding

Public Class BrailleCodingTests
    ''' <summary>
    ''' Print and Grade2 are a pair: where a test contracts Print it expects exactly Grade2, and
    ''' decontracting Grade2 must give Print back.
    ''' </summary>
    Private Const Print As String = "The house and the child."
    Private Const Grade2 As String = "⠠⠮ ⠓⠳⠎⠑ ⠯ ⠮ ⠡⠲" ' what liblouis' en-ueb-g2.ctb gives

    ''' <summary>
    ''' The shared constructor runs once, before the first test of this class; BrlDev_intern is
    ''' shared, so another class of the run may already have made the line.
    ''' </summary>
    Shared Sub New()
        ' The program's start order (Loader.LoadPronto).
        nt.Config.init()
        If nt.Braille.BrlDev_intern Is Nothing Then nt.Braille.init() ' one braille line for the whole run, as in the program
        nt.Strings.init()
        BrailleServices.init()
    End Sub

    <Fact>
    Public Sub TheLiblouisTranslatorsAreListedAtStart()
        Dim g2 As BrailleCodeObject = BrailleServices.FindBrailleCodeObjectByName("UEB grade 2")
        Assert.NotNull(g2)
        Assert.Equal(enBrailleCodes.grade2, g2.BrlCuID.Code)
        Assert.True(g2.DoesIndexes)
    End Sub

    <Fact>
    Public Sub ContractsWithIndexesThroughTheReadingDefault()
        ' ReadingDefaultCodes is shared state, so each test that needs grade 2 as the reading
        ' default adds it itself instead of relying on test order.
        BrailleServices.ReadingDefaultCodes.Add(BrailleServices.FindBrailleCodeObjectByName("UEB grade 2"))
        ' IndexPos is passed ByRef: it goes in as 4, the start of "house" in Print, and must come
        ' back as 3, that word's place in Grade2.
        Dim pos As Integer = 4
        Assert.Equal(Grade2, BrailleServices.Contract(Print, IndexPos:=pos))
        Assert.Equal(3, pos)
    End Sub

    <Fact>
    Public Sub UncontractedContextSwapsGradeTwoForGradeOne()
        BrailleServices.ReadingDefaultCodes.Add(BrailleServices.FindBrailleCodeObjectByName("UEB grade 2"))
        ' With grade 2 as the reading default, asking for the uncontracted context must give grade
        ' 1 instead.
        Dim code As BrailleCodeObject = BrailleServices.FindGeneralDefault(enBraillePurposes.forReading, 1033, Nothing, enBrailleContext.UncontractedContext, enTranslationDirection.forwards)
        Assert.Equal("UEB grade 1", code.ToString)
    End Sub

    <Fact>
    Public Sub TheEditorContractsAndDecontractsThroughGradeTwo()
        nt.EditorSettings.Translator = "UEB grade 2"
        nt.clsGrade2Translator.init()
        nt.clsGrade2Translator.SelectTranslator("UEB grade 2")
        Assert.Equal(Grade2, nt.clsGrade2Translator.Contract(Print, True))
        Assert.Equal(Print, nt.clsGrade2Translator.Decontract(Grade2))
    End Sub
End Class
