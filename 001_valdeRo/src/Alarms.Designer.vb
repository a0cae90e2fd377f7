Partial Public Class Alarms
    Inherits System.Windows.Forms.Form
#Region " Vom Windows Form Designer generierter Code "

    'Die Form überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Private WithEvents BT_Alarm2 As System.Windows.Forms.Button
    Private WithEvents BT_Alarm3 As System.Windows.Forms.Button
    Private WithEvents BT_Alarm4 As System.Windows.Forms.Button
    Friend WithEvents BT_Alarm1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Alarm1 = New System.Windows.Forms.Button
        Me.BT_Alarm2 = New System.Windows.Forms.Button
        Me.BT_Alarm3 = New System.Windows.Forms.Button
        Me.BT_Alarm4 = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        '
        'BT_Alarm1
        '
        Me.BT_Alarm1.Location = New System.Drawing.Point(16, 16)
        Me.BT_Alarm1.Size = New System.Drawing.Size(280, 20)
        Me.BT_Alarm1.Text = "_ACTIVE_ _NAME_ _TIME_"
        '
        'BT_Alarm2
        '
        Me.BT_Alarm2.Location = New System.Drawing.Point(16, 40)
        Me.BT_Alarm2.Size = New System.Drawing.Size(280, 20)
        Me.BT_Alarm2.Text = "_ACTIVE_ _NAME_ _TIME_"
        '
        'BT_Alarm3
        '
        Me.BT_Alarm3.Location = New System.Drawing.Point(16, 64)
        Me.BT_Alarm3.Size = New System.Drawing.Size(280, 20)
        Me.BT_Alarm3.Text = "_ACTIVE_ _NAME_ _TIME_"
        '
        'BT_Alarm4
        '
        Me.BT_Alarm4.Location = New System.Drawing.Point(16, 88)
        Me.BT_Alarm4.Size = New System.Drawing.Size(280, 20)
        Me.BT_Alarm4.Text = "_ACTIVE_ _NAME_ _TIME_"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(16, 168)
        Me.BT_OK.Text = "OK"
        '
        'Alarms
        '
        Me.ClientSize = New System.Drawing.Size(314, 206)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Alarm4)
        Me.Controls.Add(Me.BT_Alarm3)
        Me.Controls.Add(Me.BT_Alarm2)
        Me.Controls.Add(Me.BT_Alarm1)
        Me.Text = "Alarms"

    End Sub

#End Region
End Class
