''' <summary>
''' The editor's Position in text dialog: percent, position, and page, line and column. done
''' reports which of them the user changed (the first changed one, in that order).
''' </summary>
Public Class Position
    Public Enum enChangedPar
        none
        position
        percent
        PageLineColumn
    End Enum

    Public Class PositionData
        Public percent, pos, page, line, column As Int32
    End Class

    Public Event done(ByVal ChangedPar As enChangedPar, ByVal data As PositionData)

    Private WithEvents FormReader As FormReader
    Private data As PositionData

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show(ByVal data As PositionData)
        Me.data = data
        TB_Percent.Text = data.percent.ToString
        TB_Pos.Text = data.pos.ToString
        TB_Page.Text = data.page.ToString
        TB_Line.Text = data.line.ToString
        TB_Column.Text = data.column.ToString
        MyBase.Show()
        TB_Pos.Focus()
    End Sub

    ''' <summary>
    ''' Stores the field's number in value; returns True if it differs from before. Text that is no
    ''' number leaves the value as it was.
    ''' </summary>
    Private Shared Function Take(ByVal tb As Control, ByRef value As Int32) As Boolean
        Dim v As Int32
        If Not Int32.TryParse(tb.Text.Trim, v) OrElse v = value Then Return False
        value = v
        Return True
    End Function

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim par As enChangedPar = enChangedPar.none
        If Take(TB_Pos, data.pos) Then
            par = enChangedPar.position
        ElseIf Take(TB_Percent, data.percent) Then
            par = enChangedPar.percent
        Else
            Dim p As Boolean = Take(TB_Page, data.page)
            Dim l As Boolean = Take(TB_Line, data.line)
            Dim c As Boolean = Take(TB_Column, data.column)
            If p OrElse l OrElse c Then par = enChangedPar.PageLineColumn
        End If
        Hide()
        RaiseEvent done(par, data)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(enChangedPar.none, data)
    End Sub
End Class
