''' <summary>
''' Wraps one braille translator as a name, three capability flags and three optional delegates
''' supplied by the plug-in that built it. Each Do method forwards to its delegate, and when that
''' delegate is Nothing it returns the input unchanged, so a translator that lacks a step still
''' yields usable text.
''' </summary>
Public Class GradeTwo

    Public Delegate Function fnContract(ByVal UncontractedText As String, ByVal OutputBrailleUnicode As Boolean) As String
    Public Delegate Function fnDecontract(ByVal ContractedText As String) As String
    Public Delegate Function fnParseBeforeContract(ByVal UncontractedText As String) As String

    ''' <summary>
    ''' clsGrade2Translator.SelectTranslator matches Name exactly, while sorting searches it
    ''' case-insensitively.
    ''' </summary>
    Friend Name As String = "MyLanguage_Grade2"
    Friend canContract As Boolean = False
    Friend canDecontract As Boolean = False
    Friend DecontractWholeWordsOnly As Boolean = True
    Private _Contract As fnContract
    Private _Decontract As fnDecontract
    Private _Parse As fnParseBeforeContract


    Public Sub New(ByVal Name As String, ByVal CanContract As Boolean, ByVal CanDecontract As Boolean, ByVal DecontractWholeWordsOnly As Boolean, ByVal Contract As fnContract, ByVal Decontract As fnDecontract, ByVal ParseBeforeContract As fnParseBeforeContract)
        Me.Name = Name
        Me.canContract = CanContract
        Me.canDecontract = CanDecontract
        Me.DecontractWholeWordsOnly = DecontractWholeWordsOnly
        _Contract = Contract
        _Decontract = Decontract
        _Parse = ParseBeforeContract
    End Sub

    Friend Function DoContract(ByVal UncontractedText As String, ByVal OutputBrailleUnicode As Boolean) As String
        ' Empty input returns empty without calling the delegate, even when one is set.
        If UncontractedText = "" Then
            Return ""
        ElseIf _Contract Is Nothing Then
            Return UncontractedText
        Else
            Return _Contract.Invoke(UncontractedText, OutputBrailleUnicode)
        End If
    End Function

    Friend Function DoDecontract(ByVal ContractedText As String) As String
        If _Decontract Is Nothing Then
            Return ContractedText
        Else
            Return _Decontract.Invoke(ContractedText)
        End If
    End Function

    Friend Function DoParse(ByVal UncontractedText As String) As String
        If _Parse Is Nothing Then
            Return UncontractedText
        Else
            Return _Parse.Invoke(UncontractedText)
        End If
    End Function

    ''' <summary>
    ''' Returns Name, so the object prints as its translator name.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = Name
    End Function
End Class
