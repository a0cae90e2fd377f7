''' <summary>
''' Edits the braille templates of one kind of control: the items can be shown or hidden and
''' moved. The template must keep the mandatory items of the kind.
''' </summary>
Friend Class ControlsPresentation

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Show sets this object. It supplies the current template, the mandatory items and the section
    ''' that OK writes to.
    ''' </summary>
    Private sett As ControlsSettings.Presentation
    ''' <summary>
    ''' Clicking a button takes the focus away from the lists, so ChangeItem works on the list
    ''' remembered here instead of the focused control.
    ''' </summary>
    Private lastList As ListBox

    Friend Class ControlsPresentation_Strings
        Public MsgMandatoryMissing As String = "The braille template must show _ITEMS_."
    End Class
    Private str As New ControlsPresentation_Strings

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Friend Overloads Sub Show(ByVal sett As ControlsSettings.Presentation)
        Me.sett = sett
        ' Both lists are filled from the current template, and Fill selects each list's first
        ' item.
        Fill(LB_Braille, sett.current.BrailleItems())
        Fill(LB_BrailleShort, sett.current.Braille_Short_Items())
        ' LB_Braille is the target of the buttons until LB_BrailleShort is entered.
        lastList = LB_Braille
        MyBase.Show()
        FormReader.SetInitialFocus(LB_Braille)
    End Sub

    Private Shared Sub Fill(ByVal lb As ListBox, ByVal items As List(Of StandardDialogs.SelectAndSortItems.PresentationItem))
        lb.Items.Clear()
        For Each it As StandardDialogs.SelectAndSortItems.PresentationItem In items
            lb.Items.Add(it)
        Next
        ' An empty list keeps SelectedIndex -1, so ChangeItem on it beeps.
        If lb.Items.Count > 0 Then lb.SelectedIndex = 0
    End Sub

    Private Sub LB_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles LB_Braille.Enter, LB_BrailleShort.Enter
        lastList = CType(sender, ListBox)
    End Sub

    ''' <summary>
    ''' Moves the selected item of the last used list by delta places, or toggles it (delta 0).
    ''' </summary>
    Private Sub ChangeItem(ByVal delta As Integer)
        Dim i As Integer = lastList.SelectedIndex
        ' For example, with three items, moving index 0 by -1 or index 2 by +1 beeps and changes
        ' nothing.
        If i < 0 OrElse i + delta < 0 OrElse i + delta >= lastList.Items.Count Then
            Audio.beep(Audio.enBeep.err, False)
            Exit Sub
        End If
        Dim it As StandardDialogs.SelectAndSortItems.PresentationItem = CType(lastList.Items(i), StandardDialogs.SelectAndSortItems.PresentationItem)
        If delta = 0 Then it.Selected = Not it.Selected
        ' The item is removed and inserted again even for delta 0, so the list shows it anew with
        ' its changed state.
        lastList.Items.RemoveAt(i)
        lastList.Items.Insert(i + delta, it)
        lastList.SelectedIndex = i + delta
        ' The focus goes back to the list, so that the next key acts on it.
        lastList.Focus()
    End Sub
    Private Sub BT_Toggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Toggle.Click
        ChangeItem(0)
    End Sub
    Private Sub BT_Up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Up.Click
        ChangeItem(-1)
    End Sub
    Private Sub BT_Down_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Down.Click
        ChangeItem(1)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Only the LB_Braille template is checked against the mandatory items. The short template
        ' is stored without this check.
        Dim data As String = StandardDialogs.SelectAndSortItems.ConvertItemsToData(LB_Braille.Items)
        Dim template As String = StandardDialogs.SelectAndSortItems.ConvertDataToTemplate(data)
        ' Brl_Mandatory is comma-separated, and empty entries are skipped. Each entry must occur
        ' as a substring of the template, and the message names all mandatory items, not only the
        ' missing one.
        For Each m As String In sett.Brl_Mandatory.Split(","c)
            If m <> "" AndAlso template.IndexOf(m) < 0 Then
                LB_Braille.Focus()
                StandardDialogs.MsgBox.ShowMessage(str.MsgMandatoryMissing.Replace("_ITEMS_", ControlsSettings.PlaceholderNames.ToLocalizedNames(sett.Brl_Mandatory)), StandardDialogs.MsgBox.enMessageType.error)
                Exit Sub
            End If
        Next
        ' Nothing is stored until every mandatory item was found. Both templates are then written
        ' into this kind's section of the user file.
        sett.current.Braille = data
        sett.current.Braille_Short = StandardDialogs.SelectAndSortItems.ConvertItemsToData(LB_BrailleShort.Items)
        FormReader.WriteUserData(sett.current, ControlsSettings.XML_UserFile, sett.SectionName)
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
