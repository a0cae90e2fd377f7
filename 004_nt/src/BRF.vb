Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Braille document (BRF) settings dialog and the BRF conversion. A BRF file holds ASCII braille,
''' formatted to lines and pages; the editor holds its text as Unicode braille without that
''' formatting.
''' </summary>
Friend Class BRF
    Public Class clsBRFSettings
        Public Translator As String = ""
        Public Allow8Dots As Boolean = False
    End Class

    Public Shared BRFSettings As New clsBRFSettings
    Private Shared _CurrentTranslator As BrailleCoding.BrailleCodeObject

    Private WithEvents FormReader As FormReader

    Public Shared Sub init()
        nt.FormReader.ReadUserData(BRFSettings, "Editor.xml", "BRF")
        _CurrentTranslator = Nothing
    End Sub

    ''' <summary>
    ''' The braille code of braille files: the one chosen in the settings, else the first code that
    ''' supports BRF (Nothing if there is none).
    ''' </summary>
    Public Shared ReadOnly Property CurrentTranslator() As BrailleCoding.BrailleCodeObject
        Get
            If _CurrentTranslator Is Nothing Then
                For Each t As BrailleCoding.BrailleCodeObject In BRFcodes()
                    If _CurrentTranslator Is Nothing OrElse t.TranslatorName.content = BRFSettings.Translator Then _CurrentTranslator = t
                Next
            End If
            Return _CurrentTranslator
        End Get
    End Property

    Private Shared Function BRFcodes() As List(Of BrailleCoding.BrailleCodeObject)
        Dim l As New List(Of BrailleCoding.BrailleCodeObject)
        For Each t As BrailleCoding.BrailleCodeObject In BrailleCoding.BrailleServices.AllBrailleCodes
            If t.SupportsBRF Then l.Add(t)
        Next
        Return l
    End Function

#Region " Conversion "
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    ''' <summary>
    ''' Reads the BRF file src into tmp as Unicode braille text, after stripping page numbers, page
    ''' breaks and line formatting as the parameters (the user's BRF defaults) say. Returns False
    ''' without a translator or if the file cannot be converted.
    ''' </summary>
    Public Shared Function readFile(ByVal src As String, ByVal tmp As String, ByRef prm As BrailleCoding.BRFparameters, ByVal tr As BrailleCoding.BrailleCodeObject) As Boolean
        If tr Is Nothing Then Return False
        prm = BrailleCoding.BrailleServices.DefaultBRFparameters
        Try
            Dim s As String = File.ReadAllText(src, Latin1).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            Dim pages() As String = s.Split(ChrW(12))
            If prm.stripPageNumbers Then
                Dim num As New Regex(" {" & Math.Max(prm.minSpacesBeforePageNumber, 1) & ",}#[a-jA-J0-9]+ *$")
                For p As Integer = 0 To pages.Length - 1
                    Dim lines() As String = pages(p).Split(ChrW(13))
                    Dim last As Integer = lines.Length - 1
                    While last > 0 AndAlso lines(last).Trim = "" : last -= 1 : End While
                    lines(0) = num.Replace(lines(0), "")
                    lines(last) = num.Replace(lines(last), "")
                    pages(p) = String.Join(vbCr, lines)
                Next
            End If
            s = String.Join(If(prm.stripPageBreaks, vbCr, ChrW(12).ToString), pages)
            ' Lines of one paragraph are joined; an empty or indented line starts a new paragraph.
            If prm.stripFormatOnOpen Then s = Regex.Replace(s, "(?<=\S) *\r(?=\S)", " ")
            File.WriteAllText(tmp, tr.AsciiBrailleToUnicodeBraille(s), Encoding.Unicode)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the Unicode braille text file srcU as the BRF file dst: ASCII braille, with lines
    ''' wrapped to the line width and pages of the page length, page breaks and page numbers (at the
    ''' right of each page's last line) as the parameters say.
    ''' </summary>
    Public Shared Function saveFile(ByVal srcU As String, ByVal dst As String, ByVal prm As BrailleCoding.BRFparameters, ByVal tr As BrailleCoding.BrailleCodeObject, ByVal cookie As Object) As Boolean
        Try
            Dim s As String = File.ReadAllText(srcU).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            If Not tr Is Nothing Then s = tr.UnicodeBrailleToAsciiBraille(s, prm)
            If prm.formatOnSave Then s = Format(s, prm)
            File.WriteAllText(dst, s.Replace(vbCr, vbCrLf), Latin1)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Shared Function Format(ByVal s As String, ByVal prm As BrailleCoding.BRFparameters) As String
        Dim width As Integer = Math.Max(prm.lineWidth, 10)
        Dim perPage As Integer = Math.Max(prm.pageLength - If(prm.includePageNumbers, 1, 0), 1)
        Dim r As New StringBuilder, page As Integer = 1
        For Each pg As String In s.Split(ChrW(12))
            Dim lines As New List(Of String)
            For Each para As String In pg.Split(ChrW(13))
                Do
                    If para.Length <= width Then lines.Add(para) : Exit Do
                    Dim cut As Integer = para.LastIndexOf(" "c, width)
                    If cut <= 0 Then cut = width
                    lines.Add(para.Substring(0, cut))
                    para = para.Substring(cut).TrimStart(" "c)
                Loop
            Next
            Dim i As Integer = 0
            Do
                Dim n As Integer = Math.Min(perPage, lines.Count - i)
                For k As Integer = 0 To n - 1
                    r.Append(lines(i + k)).Append(vbCr)
                Next
                i += n
                If prm.includePageNumbers Then
                    For k As Integer = n To perPage - 1 : r.Append(vbCr) : Next
                    Dim num As String = "#" & String.Concat(Array.ConvertAll(page.ToString.ToCharArray, Function(c) "jabcdefghi"(AscW(c) - 48).ToString))
                    r.Append(num.PadLeft(width)).Append(vbCr)
                End If
                page += 1
                If prm.includePageBreaks Then r.Append(ChrW(12))
            Loop While i < lines.Count
        Next
        Return r.ToString
    End Function
#End Region

#Region " Dialog "
    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show()
        LB_Translator.Items.Clear()
        For Each t As BrailleCoding.BrailleCodeObject In BRFcodes()
            LB_Translator.Items.Add(t.TranslatorName.content)
        Next
        If Not CurrentTranslator Is Nothing Then LB_Translator.SelectedItem = CurrentTranslator.TranslatorName.content
        CB_Allow8Dots.Checked = BRFSettings.Allow8Dots
        TB_LineWidth.Text = BrailleCoding.BrailleServices.DefaultBRFparameters.lineWidth.ToString
        TB_PageLength.Text = BrailleCoding.BrailleServices.DefaultBRFparameters.pageLength.ToString
        MyBase.Show()
        LB_Translator.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        If Not LB_Translator.SelectedItem Is Nothing Then
            BRFSettings.Translator = LB_Translator.SelectedItem.ToString
            _CurrentTranslator = Nothing
        End If
        BRFSettings.Allow8Dots = CB_Allow8Dots.Checked
        nt.FormReader.WriteUserData(BRFSettings, "Editor.xml", "BRF")
        Dim prm As BrailleCoding.BRFparameters = BrailleCoding.BrailleServices.DefaultBRFparameters
        Dim v As Integer
        If Integer.TryParse(TB_LineWidth.Text, v) AndAlso v > 0 Then prm.lineWidth = v
        If Integer.TryParse(TB_PageLength.Text, v) AndAlso v > 0 Then prm.pageLength = v
        BrailleCoding.BrailleServices.DefaultBRFparameters = prm
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
#End Region
End Class
