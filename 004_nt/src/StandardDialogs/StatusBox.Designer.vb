Namespace StandardDialogs
Partial Class StatusBox
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)

	End Sub


	Friend WithEvents TbMessage As nt.Controls.TextBox
	Friend WithEvents Btcancel As System.Windows.Forms.Button
	Friend WithEvents Timer As System.Windows.Forms.Timer
	' NOTE: The following procedure is required by the Windows Form Designer


	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.TbMessage = New nt.Controls.TextBox
		Me.Btcancel = New System.Windows.Forms.Button
		Me.Timer = New System.Windows.Forms.Timer
		Me.Timer_quiet = New System.Windows.Forms.Timer
		Me.Timer_freezeContent = New System.Windows.Forms.Timer
		Me.SuspendLayout()
		' 
		' TbMessage
		' 
		Me.TbMessage.Location = New System.Drawing.Point(8, 8)
		Me.TbMessage.Name = "TbMessage"
		Me.TbMessage.ReadOnly = True
		Me.TbMessage.Size = New System.Drawing.Size(256, 20)
		Me.TbMessage.TabIndex = 1
		' 
		' Btcancel
		' 
		Me.Btcancel.Location = New System.Drawing.Point(88, 56)
		Me.Btcancel.Name = "Btcancel"
		Me.Btcancel.Size = New System.Drawing.Size(80, 20)
		Me.Btcancel.TabIndex = 0
		Me.Btcancel.Text = "cancel"
		' 
		' Timer
		' 
		Me.Timer.Interval = 10000
		' 
		' Timer_quiet
		' 
		Me.Timer_quiet.Interval = 1000
		' 
		' Timer_freezeContent
		' 
		Me.Timer_freezeContent.Interval = 3000
		' 
		' StatusBox
		' 
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.ClientSize = New System.Drawing.Size(274, 88)
		Me.Controls.Add(Me.Btcancel)
		Me.Controls.Add(Me.TbMessage)
		Me.Name = "StatusBox"
		Me.Text = "StatusBox"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents Timer_quiet As System.Windows.Forms.Timer
	Private WithEvents Timer_freezeContent As System.Windows.Forms.Timer

End Class

End Namespace
