' Creates the update, cleanup and reset forms and sends clicks on the System menu to the matching
' form. The update form's constructor builds that menu and the AppManager whose events are handled
' here, so load must run before any menu event can arrive.
Imports nt

Public Class SystemTools
    Friend Shared WithEvents AppManager As AppManager

    Friend Shared TheUpdate As SystemUpdate
    Friend Shared TheCleanup As Cleanup
    Friend Shared TheReset As FactoryReset

    Friend Shared Sub load()
        TheUpdate = New SystemUpdate
        TheCleanup = New Cleanup
        TheReset = New FactoryReset
    End Sub

    Friend Shared Sub Common_On_MenuItemClick(ByVal mi As MenuItem)
        ' Menu items are matched by reference against the items owned by TheUpdate.
        If mi Is TheUpdate.MI_Update Then
            TheUpdate.ShowMe()
        ElseIf mi Is TheUpdate.MI_CleanupMemory Then
            TheCleanup.ShowMe()
        ElseIf mi Is TheUpdate.MI_ResetDevice Then
            TheReset.ShowMe()
        End If
    End Sub

#Region "eventhandlers"
    Private Shared Sub AppManager_On_LoadFinished() Handles AppManager.On_LoadFinished
        ' Blocks for five seconds when the start-up update check returns True.
        If clsUpdate.updateOnStart() Then
            System.Threading.Thread.Sleep(5000)
        End If
    End Sub

    Private Shared Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        Common_On_MenuItemClick(mi)
    End Sub

#End Region

End Class
