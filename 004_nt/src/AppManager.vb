<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("nt.Tests")>

''' <summary>
''' Registry of the application forms. Each form creates its own instance and receives the
''' events of the shell through it; the Shared raisers and offers go to every instance.
''' </summary>
Public Class AppManager

    Public Enum MenuSection
        main
        Apps
        CommSection
        mnuView
    End Enum

    ''' <summary>Instances in creation order; offers go to the newest first, so the main menu comes last.</summary>
    Private Shared Instances As New List(Of AppManager)
    Private Shared MenuEntries As New List(Of clsMenuEntry)
    Private Owner As Form

    Private Class clsMenuEntry
        Public mi As MenuItem, section As MenuSection, key As Integer
    End Class

    Public Event On_MenuItemClick(ByVal mi As MenuItem)
    Public Event On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As ArrayList, ByRef consumed As Boolean)
    Public Event On_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
    Public Event On_GlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)
    Public Event On_RequestSuspend(ByRef deny As Boolean)
    Public Event On_Suspending()
    Public Event On_WakeUp()
    Public Event On_Switchon()
    Public Event On_Switchoff()
    Public Event On_MediaChanged(ByVal Path As String, ByVal inserted As Boolean)
    Public Shared Event On_LoadFinished()
    Public Shared Event On_FileSaved(ByVal Filename As String)

    Public Sub New(ByVal owner As Form)
        Instances.Add(Me)
        Me.Owner = owner
    End Sub

#Region "menu"
    Public Sub AddMenuItem(ByVal text As String, ByVal section As MenuSection, ByVal sortKey As Integer)
        AddMenuItem(New MenuItem(text), section, sortKey)
    End Sub

    ''' <summary>Every leaf of mi raises On_MenuItemClick on this instance only.</summary>
    Public Sub AddMenuItem(ByVal mi As MenuItem, ByVal section As MenuSection, ByVal sortKey As Integer)
        Dim e As New clsMenuEntry
        e.mi = mi : e.section = section : e.key = sortKey
        MenuEntries.Add(e)
        HookLeaves(mi)
    End Sub

    Private Sub HookLeaves(ByVal mi As MenuItem)
        If mi.MenuItems.Count = 0 Then
            AddHandler mi.Click, AddressOf MenuItem_Click
        Else
            For Each child As MenuItem In mi.MenuItems
                HookLeaves(child)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The owner's form, still shown behind the menu, only comes to the front in the handler;
    ''' FormReader makes it the active form first.
    ''' </summary>
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Owner IsNot Nothing AndAlso Owner.Visible Then FormReader.MakeActive(Owner)
        RaiseEvent On_MenuItemClick(CType(sender, MenuItem))
    End Sub

    ''' <summary>
    ''' Puts the app items into the main menu, sorted by section and then by sort key: main, Apps and
    ''' CommSection above the built-in entries, mnuView below them.
    ''' </summary>
    Public Shared Sub SortMenu()
        If ProntoMenu Is Nothing Then Return
        Dim root As MenuItem = ProntoMenu.MI_Pronto
        MenuEntries.Sort(Function(a, b) If(a.section = b.section, a.key.CompareTo(b.key), a.section.CompareTo(b.section)))
        Dim pos As Integer = 0
        For Each e As clsMenuEntry In MenuEntries
            If e.mi.Parent IsNot Nothing Then e.mi.Parent.MenuItems.Remove(e.mi)
            If e.section = MenuSection.mnuView Then
                root.MenuItems.Add(e.mi)
            Else
                root.MenuItems.Add(pos, e.mi)
                pos += 1
            End If
        Next
    End Sub
#End Region

#Region "offers and notifications"
    ''' <summary>The first application that sets consumed takes the file.</summary>
    Public Shared Sub OfferFile(ByVal file As String, ByVal marked As ArrayList, ByRef consumed As Boolean)
        For Each am As AppManager In Newest()
            am.RaiseFileOffered(file, marked, consumed)
            If consumed Then Exit For
        Next
    End Sub
    Private Sub RaiseFileOffered(ByVal file As String, ByVal marked As ArrayList, ByRef consumed As Boolean)
        RaiseEvent On_FileOffered(file, marked, consumed)
    End Sub

    Public Shared Sub OfferGlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        For Each am As AppManager In Newest()
            am.RaiseGlobalKeys(ie, consumed)
            If consumed Then Exit For
        Next
    End Sub
    Private Sub RaiseGlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        RaiseEvent On_GlobalKeys(ie, consumed)
    End Sub

    Public Shared Sub OfferGlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)
        For Each am As AppManager In Newest()
            am.RaiseGlobalPS2Keys(e)
            If e.Handled Then Exit For
        Next
    End Sub
    Private Sub RaiseGlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)
        RaiseEvent On_GlobalPS2Keys(e)
    End Sub

    Public Sub Notify_FileSaved(ByVal fullname As String)
        RaiseEvent On_FileSaved(fullname)
    End Sub

    Public Shared Sub RaiseEvent_OnLoadFinished()
        RaiseEvent On_LoadFinished()
        MediaChanged.Start()
    End Sub

    Public Shared Sub RaiseEvent_On_Switchon()
        For Each am As AppManager In Newest()
            am.RaiseSwitch(True)
        Next
    End Sub
    Public Shared Sub RaiseEvent_On_Switchoff()
        For Each am As AppManager In Newest()
            am.RaiseSwitch(False)
        Next
    End Sub
    Private Sub RaiseSwitch(ByVal isOn As Boolean)
        If isOn Then RaiseEvent On_Switchon() Else RaiseEvent On_Switchoff()
    End Sub

    ''' <summary>Every application is asked; any of them can set denied.</summary>
    Public Shared Sub SendRequestSuspendEvent(ByRef denied As Boolean)
        For Each am As AppManager In Newest()
            am.RaiseRequestSuspend(denied)
        Next
    End Sub
    Private Sub RaiseRequestSuspend(ByRef deny As Boolean)
        RaiseEvent On_RequestSuspend(deny)
    End Sub

    Public Shared Sub SendSuspendingEvent()
        For Each am As AppManager In Newest()
            am.RaiseSuspendWake(True)
        Next
    End Sub
    Public Shared Sub SendWakeupEvent()
        For Each am As AppManager In Newest()
            am.RaiseSuspendWake(False)
        Next
    End Sub
    Private Sub RaiseSuspendWake(ByVal suspending As Boolean)
        If suspending Then RaiseEvent On_Suspending() Else RaiseEvent On_WakeUp()
    End Sub

    Private Sub RaiseMediaChanged(ByVal path As String, ByVal inserted As Boolean)
        RaiseEvent On_MediaChanged(path, inserted)
    End Sub

    Private Shared Function Newest() As List(Of AppManager)
        Dim l As New List(Of AppManager)(Instances)
        l.Reverse()
        Return l
    End Function
#End Region

#Region "power"
    Public Sub SwitchOn(ByVal silent As Boolean)
        Power.SwitchOn(silent)
    End Sub

    ''' <summary>Restarts the auto power-off countdown, e.g. while a long job keeps the device awake.</summary>
    Public Sub AutoPowerOff_ResetCounter()
        Power.ResetCounter()
    End Sub
#End Region

    ''' <summary>
    ''' Watches the removable storage media and reports each one that appears or disappears through
    ''' On_MediaChanged. After a suspend the state is compared again at once.
    ''' </summary>
    Public Class MediaChanged
        Private Shared Present As Dictionary(Of String, Boolean)
        Private Shared WithEvents Tmr As Timer

        Friend Shared Sub Start()
            If Tmr IsNot Nothing Then Return
            Check()
            Tmr = New Timer
            Tmr.Interval = 2000
            Tmr.Enabled = True
        End Sub

        Public Shared Sub InitAfterSuspend()
            Check()
        End Sub

        Private Shared Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
            Check()
        End Sub

        Private Shared Sub Check()
            Dim first As Boolean = Present Is Nothing
            If first Then Present = New Dictionary(Of String, Boolean)
            For Each p As String In New String() {Strings.Pathes.StorageCard, Strings.Pathes.Stick, Strings.Pathes.Harddisk}
                Dim exists As Boolean = System.IO.Directory.Exists(p)
                If Not first AndAlso Present(p) <> exists Then
                    For Each am As AppManager In Newest()
                        am.RaiseMediaChanged(p, exists)
                    Next
                End If
                Present(p) = exists
            Next
        End Sub
    End Class

End Class
