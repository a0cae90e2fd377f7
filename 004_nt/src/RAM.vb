''' <summary>
''' Shows how much memory the program uses (menu settings, memory; only with EditLocalize).
''' </summary>
Friend Class RAM

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        ' OK is both the default and the cancel button, so Enter and Escape both close the window.
        FormReader.SetCancelButton(BT_OK)
    End Sub

    Friend Overloads Sub Show()
        Dim p As Process = Process.GetCurrentProcess()
        ' The values are read once for each Show, and integer division truncates them: 2047 bytes
        ' shows as 1 KB. GetTotalMemory(False) does not force a collection first.
        TB_Memory.Text = "managed heap: " & (GC.GetTotalMemory(False) \ 1024).ToString & " KB" & vbNewLine & _
            "working set: " & (p.WorkingSet64 \ 1024).ToString & " KB" & vbNewLine & _
            "private memory: " & (p.PrivateMemorySize64 \ 1024).ToString & " KB" & vbNewLine & _
            "virtual memory: " & (p.VirtualMemorySize64 \ 1024).ToString & " KB"
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Memory)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Close, not Hide as in the other dialogs.
        Close()
    End Sub
End Class
