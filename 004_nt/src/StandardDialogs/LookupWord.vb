' Lets the user pick a lookup target for a word and hands the resulting string to
' AppManager.OfferFile. Show reuses one shared form. init trims the word, rereads the name/target
' pairs from the localized XML file into two parallel lists, fills the list box and shows the form
' non-modally. On OK, the chosen target's _WORD_ placeholder is replaced by the word; a missing
' selection only beeps.
Imports System.Xml
Imports System.IO

Namespace StandardDialogs
Public Class LookupWord
    Inherits System.Windows.Forms.Form
    Private Shared MyObject As LookupWord
    Protected WithEvents FormReader As FormReader

    ''' <summary>
    ''' The same file name serves both for control localization and for the lookup entries read in
    ''' init.
    ''' </summary>
    Private Shared XMLFile As String = "LookupWords.xml"
    ''' <summary>
    ''' names(i) is shown at list index i and targets(i) is its template; ReadFile always adds to
    ''' both together, so their counts match.
    ''' </summary>
    Private names As New List(Of String)
    Private targets As New List(Of String)

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        MyNew()

    End Sub

    Private Sub MyNew()

        ''
        '' Form auf lesbarkeit prüfen:
        ''-------------------------------
        FormReader = New FormReader(Me, False)

        ''Form lokalisieren:
        '' ---------------
        BtOK.Text = Strings.Buttons.OK
        Btcancel.Text = Strings.Buttons.Cancel
        FormReader.LocalizeControls(XMLFile, Nothing)

        FormReader.SetDefaultButton(BtOK)
        FormReader.SetCancelButton(Btcancel)
    End Sub

    Public Shared Overloads Sub Show(ByVal word As String)
        If MyObject Is Nothing Then MyObject = New LookupWord
        MyObject.init(word)
    End Sub
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim run As Boolean = False
        Dim text As String = ""
        Dim idx As Int32

        text = TbWord.Text.Trim
        idx = LB_Target.SelectedIndex
        ' idx is -1 when nothing is selected.
        If idx >= 0 And idx < targets.Count Then
            ' Example: word " Haus " is trimmed to "Haus", so a template "q=_WORD_" becomes
            ' "q=Haus".
            text = targets(idx).Replace("_WORD_", text)
            AppManager.OfferFile(text, Nothing, run)
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
        ' The form hides in both branches, so an error beep also closes it.
        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub
    Private Sub init(ByVal word As String)
        word = word.Trim
        Dim i As Int32
        TbWord.Text = word

        '' die liste der Stichworte/Lookups lesen:
        Dim fname As String = Strings.Pathes.Localize(-1) & "\" & XMLFile
        ' If the file cannot be opened, the lists are not cleared and keep the entries from the
        ' previous Show.
        ReadFile(fname, names, targets)
        LB_Target.Items.Clear()
        For i = 0 To names.Count - 1
            LB_Target.Items.Add(names(i))
        Next

        If names.Count > 0 Then
            Try
                LB_Target.SelectedIndex = 0
            Catch ex As Exception

            End Try
        End If
        ' An empty word sends focus to the text box for typing; otherwise focus goes straight to
        ' the target list.
        If word = "" Then
            FormReader.SetInitialFocus(TbWord)
        Else
            FormReader.SetInitialFocus(LB_Target)
        End If

        ''anzeigen:
        Me.Show()
    End Sub

    ''' <summary>
    ''' Walks the XML with depth tracking: a depth-1 element whose name starts with "item" opens an
    ''' entry, its depth-2 name or target child selects the field, and the depth-3 text fills it.
    ''' Example:
    ''' &lt;root&gt;&lt;item1&gt;&lt;name&gt;A&lt;/name&gt;&lt;target&gt;T&lt;/target&gt;&lt;/item1&gt;&lt;/root&gt;
    ''' adds "A" and "T".
    ''' </summary>
    Private Shared Function ReadFile(ByVal fname As String, ByRef names As List(Of String), ByRef targets As List(Of String)) As Int32
        Dim StartTag, EndTag, ItemTag As String
        Dim ItemName, ItemTarget As String

        Dim reader As XmlTextReader

        Try
            ' A missing file makes the open fail, and the error is logged below.
            reader = New XmlTextReader(IO.File.Open(fname, FileMode.Open, FileAccess.Read, FileShare.Read))
            ' Whitespace nodes get their own node types, so the Text check below ignores them.
            reader.WhitespaceHandling = WhitespaceHandling.All
            StartTag = "" : EndTag = "" : ItemTag = ""
            names.Clear()
            targets.Clear()

            ItemName = "" : ItemTarget = ""
            ' A parse error stops reading but keeps the pairs already added, and nothing is logged
            ' for it.
            Try
                While reader.Read
                    If reader.NodeType = XmlNodeType.Element Then
                        If reader.Depth = 1 Then
                            StartTag = reader.Name
                            EndTag = ""
                            ItemTag = ""
                            ' The reset at each new item stops a half-filled pair from merging
                            ' with the next item.
                            ItemName = "" : ItemTarget = ""
                        ElseIf reader.Depth = 2 Then
                            EndTag = reader.Name
                            ItemTag = ""
                        End If

                    ElseIf reader.NodeType = XmlNodeType.Text Then
                        If reader.Depth = 3 And StartTag.StartsWith("item") Then
                            If EndTag = "name" Then
                                ItemName = reader.Value
                            ElseIf EndTag = "target" Then
                                ItemTarget = reader.Value
                            End If

                            '' Eintrag Komplett? dann speichern:
                            If ItemName <> "" AndAlso ItemTarget <> "" Then
                                ' The pair is stored as soon as both fields are non-empty,
                                ' whichever order they appear in.
                                names.Add(ItemName)
                                targets.Add(ItemTarget)

                                ItemName = "" : ItemTarget = ""
                            End If

                        End If
                    End If
                End While
            Catch ex As Exception

            End Try

            reader.Close()

        Catch ex As Exception
            ' Logged only when opening the file or setting up the reader fails.
            Globals.err_file.Write("Xml-error in file " & fname, False)
        End Try

    End Function

End Class
End Namespace
