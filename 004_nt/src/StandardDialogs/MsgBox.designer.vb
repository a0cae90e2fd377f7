Imports System.Threading

Imports VarioLib
Imports nt.FormReader
Imports VgtWrapper
Imports IXGWrapper
Imports nt.PingPong
Imports nt.Warning
Imports nt.IntegerSettings
Imports nt.Controls

Namespace StandardDialogs
Partial Public Class MsgBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents TbMessage As nt.Controls.TextBox
    Friend WithEvents TimeOut As System.Windows.Forms.Timer
    Friend WithEvents BtYes As System.Windows.Forms.Button
    Friend WithEvents BtNO As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents BtOK As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.TbMessage = New nt.Controls.TextBox
        Me.BtYes = New System.Windows.Forms.Button
        Me.BtNO = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.BtOK = New System.Windows.Forms.Button
        Me.TimeOut = New System.Windows.Forms.Timer
        '
        'TbMessage
        '
        Me.TbMessage.Location = New System.Drawing.Point(8, 8)
        Me.TbMessage.ReadOnly = True
        Me.TbMessage.Size = New System.Drawing.Size(256, 20)
        Me.TbMessage.Text = ""
        '
        'BtYes
        '
        Me.BtYes.Location = New System.Drawing.Point(8, 56)
        Me.BtYes.Size = New System.Drawing.Size(56, 20)
        Me.BtYes.Text = "yes"
        '
        'BtNO
        '
        Me.BtNO.Location = New System.Drawing.Point(152, 56)
        Me.BtNO.Size = New System.Drawing.Size(56, 20)
        Me.BtNO.Text = "no"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(216, 56)
        Me.Btcancel.Size = New System.Drawing.Size(48, 20)
        Me.Btcancel.Text = "cancel"
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(80, 56)
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.Text = "OK"
        '
        'TimeOut
        '
        Me.TimeOut.Interval = 10000
        '
        'MsgBox
        '
        Me.ClientSize = New System.Drawing.Size(274, 88)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.BtNO)
        Me.Controls.Add(Me.BtYes)
        Me.Controls.Add(Me.TbMessage)
        Me.Text = "MessageBox"

    End Sub

End Class
End Namespace
