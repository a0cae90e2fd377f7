Partial Friend Class SearchReplace
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_SearchFor As System.Windows.Forms.Label
    Friend WithEvents TB_SearchFor As nt.Controls.TextBox
    Friend WithEvents L_ReplaceWith As System.Windows.Forms.Label
    Friend WithEvents TB_ReplaceWith As nt.Controls.TextBox
    Friend WithEvents CB_Back As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Capitals As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Word As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_SearchFor = New System.Windows.Forms.Label
        TB_SearchFor = New nt.Controls.TextBox
        L_ReplaceWith = New System.Windows.Forms.Label
        TB_ReplaceWith = New nt.Controls.TextBox
        CB_Back = New System.Windows.Forms.CheckBox
        CB_Capitals = New System.Windows.Forms.CheckBox
        CB_Word = New System.Windows.Forms.CheckBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_SearchFor.Location = New System.Drawing.Point(8, 8)
        L_SearchFor.Name = "L_SearchFor"
        L_SearchFor.Size = New System.Drawing.Size(90, 20)
        L_SearchFor.Text = "&search for:"
        TB_SearchFor.Location = New System.Drawing.Point(100, 8)
        TB_SearchFor.Name = "TB_SearchFor"
        TB_SearchFor.Size = New System.Drawing.Size(204, 20)
        TB_SearchFor.TabIndex = 0
        L_ReplaceWith.Location = New System.Drawing.Point(8, 34)
        L_ReplaceWith.Name = "L_ReplaceWith"
        L_ReplaceWith.Size = New System.Drawing.Size(90, 20)
        L_ReplaceWith.Text = "&replace with:"
        TB_ReplaceWith.Location = New System.Drawing.Point(100, 34)
        TB_ReplaceWith.Name = "TB_ReplaceWith"
        TB_ReplaceWith.Size = New System.Drawing.Size(204, 20)
        TB_ReplaceWith.TabIndex = 1
        CB_Back.Location = New System.Drawing.Point(8, 60)
        CB_Back.Name = "CB_Back"
        CB_Back.Size = New System.Drawing.Size(200, 20)
        CB_Back.TabIndex = 2
        CB_Back.Text = "search &backwards"
        CB_Capitals.Location = New System.Drawing.Point(8, 82)
        CB_Capitals.Name = "CB_Capitals"
        CB_Capitals.Size = New System.Drawing.Size(200, 20)
        CB_Capitals.TabIndex = 3
        CB_Capitals.Text = "match &case"
        CB_Word.Location = New System.Drawing.Point(8, 104)
        CB_Word.Name = "CB_Word"
        CB_Word.Size = New System.Drawing.Size(200, 20)
        CB_Word.TabIndex = 4
        CB_Word.Text = "whole &words only"
        BT_OK.Location = New System.Drawing.Point(32, 134)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 5
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 134)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 6
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 164)
        Controls.Add(L_SearchFor)
        Controls.Add(TB_SearchFor)
        Controls.Add(L_ReplaceWith)
        Controls.Add(TB_ReplaceWith)
        Controls.Add(CB_Back)
        Controls.Add(CB_Capitals)
        Controls.Add(CB_Word)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "SearchReplace"
        Text = "find"
        ResumeLayout(False)
    End Sub
End Class
