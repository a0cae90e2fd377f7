<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsUpdate
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.BT_Prepare = New System.Windows.Forms.Button
		Me.BT_UpdateNow = New System.Windows.Forms.Button
		Me.BT_Cancel = New System.Windows.Forms.Button
		Me.L_Status = New System.Windows.Forms.Label
		Me.L_Description = New System.Windows.Forms.Label
		Me.TB_Status = New nt.Controls.TextBox
		Me.TB_Description = New nt.Controls.TextBox
		Me.CB_RetainSettings = New System.Windows.Forms.CheckBox
		Me.CB_DeleteUpdatefile = New System.Windows.Forms.CheckBox
		Me.SuspendLayout()
		'
		'BT_Prepare
		'
		Me.BT_Prepare.Location = New System.Drawing.Point(42, 265)
		Me.BT_Prepare.Name = "BT_Prepare"
		Me.BT_Prepare.Size = New System.Drawing.Size(274, 20)
		Me.BT_Prepare.TabIndex = 28
		Me.BT_Prepare.Text = "prepare for this update"
		'
		'BT_UpdateNow
		'
		Me.BT_UpdateNow.Location = New System.Drawing.Point(42, 287)
		Me.BT_UpdateNow.Name = "BT_UpdateNow"
		Me.BT_UpdateNow.Size = New System.Drawing.Size(274, 20)
		Me.BT_UpdateNow.TabIndex = 26
		Me.BT_UpdateNow.Text = "update now"
		'
		'BT_Cancel
		'
		Me.BT_Cancel.Location = New System.Drawing.Point(146, 309)
		Me.BT_Cancel.Name = "BT_Cancel"
		Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
		Me.BT_Cancel.TabIndex = 27
		Me.BT_Cancel.Text = "cancel"
		'
		'L_Status
		'
		Me.L_Status.Location = New System.Drawing.Point(42, 174)
		Me.L_Status.Name = "L_Status"
		Me.L_Status.Size = New System.Drawing.Size(100, 20)
		Me.L_Status.Text = "Status"
		'
		'L_Description
		'
		Me.L_Description.Location = New System.Drawing.Point(42, 4)
		Me.L_Description.Name = "L_Description"
		Me.L_Description.Size = New System.Drawing.Size(100, 20)
		Me.L_Description.Text = "Description"
		'
		'TB_Status
		'
		Me.TB_Status.Location = New System.Drawing.Point(42, 195)
		Me.TB_Status.Name = "TB_Status"
		Me.TB_Status.ReadOnly = True
		Me.TB_Status.Size = New System.Drawing.Size(274, 23)
		Me.TB_Status.TabIndex = 30
		'
		'TB_Description
		'
		Me.TB_Description.Location = New System.Drawing.Point(42, 30)
		Me.TB_Description.Multiline = True
		Me.TB_Description.Name = "TB_Description"
		Me.TB_Description.ReadOnly = True
		Me.TB_Description.Size = New System.Drawing.Size(274, 141)
		Me.TB_Description.TabIndex = 29
		Me.TB_Description.Text = "This is a simple textbox"
		'
		'CB_RetainSettings
		'
		Me.CB_RetainSettings.Checked = True
		Me.CB_RetainSettings.CheckState = System.Windows.Forms.CheckState.Checked
		Me.CB_RetainSettings.Location = New System.Drawing.Point(42, 220)
		Me.CB_RetainSettings.Name = "CB_RetainSettings"
		Me.CB_RetainSettings.Size = New System.Drawing.Size(274, 20)
		Me.CB_RetainSettings.TabIndex = 31
		Me.CB_RetainSettings.Text = "retain settings"
		'
		'CB_DeleteUpdatefile
		'
		Me.CB_DeleteUpdatefile.Location = New System.Drawing.Point(42, 243)
		Me.CB_DeleteUpdatefile.Name = "CB_DeleteUpdatefile"
		Me.CB_DeleteUpdatefile.Size = New System.Drawing.Size(274, 20)
		Me.CB_DeleteUpdatefile.TabIndex = 34
		Me.CB_DeleteUpdatefile.Text = "delete updatefile after updating"
		'
		'update
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.ClientSize = New System.Drawing.Size(364, 344)
		Me.Controls.Add(Me.CB_DeleteUpdatefile)
		Me.Controls.Add(Me.CB_RetainSettings)
		Me.Controls.Add(Me.L_Description)
		Me.Controls.Add(Me.L_Status)
		Me.Controls.Add(Me.TB_Status)
		Me.Controls.Add(Me.TB_Description)
		Me.Controls.Add(Me.BT_Prepare)
		Me.Controls.Add(Me.BT_UpdateNow)
		Me.Controls.Add(Me.BT_Cancel)
		Me.Name = "update"
		Me.Text = "update"
		Me.ResumeLayout(False)

	End Sub

#End Region

#Region "define form-controls"
	Friend WithEvents BT_Prepare As System.Windows.Forms.Button
	Friend WithEvents BT_UpdateNow As System.Windows.Forms.Button
	Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents TB_Description As nt.Controls.TextBox
    Friend WithEvents TB_Status As nt.Controls.TextBox
	Friend WithEvents L_Status As System.Windows.Forms.Label
	Friend WithEvents L_Description As System.Windows.Forms.Label
	Friend WithEvents CB_RetainSettings As System.Windows.Forms.CheckBox
	Friend WithEvents CB_DeleteUpdatefile As System.Windows.Forms.CheckBox
#End Region

End Class
