''' <summary>
''' Picks the text-to-braille (.u2b) and braille-to-text (.b2u) tables from the braille folder.
''' </summary>
Friend Class BrailleTables

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Private Shared Sub FillList(ByVal lb As ListBox, ByVal pattern As String, ByVal current As String)
        lb.Items.Clear()
        Dim d As New IO.DirectoryInfo(Strings.Pathes.Braille)
        If d.Exists Then
            For Each f As IO.FileInfo In d.GetFiles(pattern)
                lb.Items.Add(f.Name)
            Next
        End If
        If Not lb.Items.Contains(current) Then lb.Items.Add(current)
        lb.SelectedItem = current
    End Sub

    ''' <summary>
    ''' Lists are refilled on every Show; focusB2U puts the focus on the braille-to-text table.
    ''' </summary>
    Friend Overloads Sub Show(ByVal focusB2U As Boolean)
        FillList(LB_U2B, "*.u2b", Braille.BrailleSettings.BrailleTableU2B)
        FillList(LB_B2U, "*.b2u", Braille.BrailleSettings.BrailleTableB2U)
        MyBase.Show()
        If focusB2U Then FormReader.SetInitialFocus(LB_B2U) Else FormReader.SetInitialFocus(LB_U2B)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Braille.BrailleSettings.BrailleTableU2B = LB_U2B.SelectedItem.ToString
        Braille.BrailleSettings.BrailleTableB2U = LB_B2U.SelectedItem.ToString
        Braille.SaveUserData()
        ' Like a profile change: the tables are reloaded only after both names are stored.
        Braille.UpdateTables(True)
        nt.FormReader.UpdateMenuShortcuts()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
