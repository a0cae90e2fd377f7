Partial Class ProntoMainMenu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As MainMenu
    Friend WithEvents MI_Pronto As MenuItem
    Friend WithEvents MenuSettings As MenuItem
    Friend WithEvents MenuGames As MenuItem
    Friend WithEvents MI_DateTime As MenuItem
    Friend WithEvents MI_Power As MenuItem
    Friend WithEvents MI_Braille As MenuItem
    Friend WithEvents MI_Debug As MenuItem
    Friend WithEvents MI_DebugAlarms As MenuItem
    Friend WithEvents MI_Keyboard As MenuItem
    Friend WithEvents MI_BrlPresentation As MenuItem
    Friend WithEvents MI_BrlStandardTables As MenuItem
    Friend WithEvents MI_AutoSuspend As MenuItem
    Friend WithEvents MI_Battery As MenuItem
    Friend WithEvents MI_BrlCursor As MenuItem
    Friend WithEvents MI_BrlCursorRead As MenuItem
    Friend WithEvents MI_BrlCursorEdit As MenuItem
    Friend WithEvents MI_BrlCursorGrade2 As MenuItem
    Friend WithEvents MI_Presentation As MenuItem
    Friend WithEvents MI_MenuPresentation As MenuItem
    Friend WithEvents MI_HideDots7and8 As MenuItem
    Friend WithEvents MI_ShowDots7and8 As MenuItem
    Friend WithEvents MI_Accelerators As MenuItem
    Friend WithEvents MI_Templates As MenuItem
    Friend WithEvents MI_MenuItem As MenuItem
    Friend WithEvents MI_Button As MenuItem
    Friend WithEvents MI_CheckBox As MenuItem
    Friend WithEvents MI_TextBox As MenuItem
    Friend WithEvents MI_TextBoxReadonly As MenuItem
    Friend WithEvents MI_ListBox As MenuItem
    Friend WithEvents MI_File As MenuItem
    Friend WithEvents MI_Folder As MenuItem
    Friend WithEvents MI_BrlDefaultCodes As MenuItem
    Friend WithEvents MI_Messages As MenuItem
    Friend WithEvents MenuItem1 As MenuItem
    Friend WithEvents MI_Memory As MenuItem
    Friend WithEvents MI_Password As MenuItem
    Friend WithEvents MI_Profiles As MenuItem
    Friend WithEvents MI_BrailleDisplayMode As MenuItem
    Friend WithEvents MI_MasterswitchCB_On As MenuItem
    Friend WithEvents MI_MasterswitchCB_Off As MenuItem
    Friend WithEvents MI_Signaling As MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MI_Pronto = New System.Windows.Forms.MenuItem
        Me.MenuGames = New System.Windows.Forms.MenuItem
        Me.MenuSettings = New System.Windows.Forms.MenuItem
        Me.MI_Signaling = New System.Windows.Forms.MenuItem
        Me.MI_Braille = New System.Windows.Forms.MenuItem
        Me.MI_BrlPresentation = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursor = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorRead = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorEdit = New System.Windows.Forms.MenuItem
        Me.MI_BrlCursorGrade2 = New System.Windows.Forms.MenuItem
        Me.MI_BrlDefaultCodes = New System.Windows.Forms.MenuItem
        Me.MI_BrlStandardTables = New System.Windows.Forms.MenuItem
        Me.MI_HideDots7and8 = New System.Windows.Forms.MenuItem
        Me.MI_ShowDots7and8 = New System.Windows.Forms.MenuItem
        Me.MI_MasterswitchCB_On = New System.Windows.Forms.MenuItem
        Me.MI_MasterswitchCB_Off = New System.Windows.Forms.MenuItem
        Me.MI_Presentation = New System.Windows.Forms.MenuItem
        Me.MI_MenuPresentation = New System.Windows.Forms.MenuItem
        Me.MI_Accelerators = New System.Windows.Forms.MenuItem
        Me.MI_Templates = New System.Windows.Forms.MenuItem
        Me.MI_MenuItem = New System.Windows.Forms.MenuItem
        Me.MI_Button = New System.Windows.Forms.MenuItem
        Me.MI_CheckBox = New System.Windows.Forms.MenuItem
        Me.MI_TextBox = New System.Windows.Forms.MenuItem
        Me.MI_TextBoxReadonly = New System.Windows.Forms.MenuItem
        Me.MI_ListBox = New System.Windows.Forms.MenuItem
        Me.MI_File = New System.Windows.Forms.MenuItem
        Me.MI_Folder = New System.Windows.Forms.MenuItem
        Me.MI_Password = New System.Windows.Forms.MenuItem
        Me.MI_Messages = New System.Windows.Forms.MenuItem
        Me.MI_Keyboard = New System.Windows.Forms.MenuItem
        Me.MI_DateTime = New System.Windows.Forms.MenuItem
        Me.MI_Power = New System.Windows.Forms.MenuItem
        Me.MI_AutoSuspend = New System.Windows.Forms.MenuItem
        Me.MI_Battery = New System.Windows.Forms.MenuItem
        Me.MI_Profiles = New System.Windows.Forms.MenuItem
        Me.MI_Memory = New System.Windows.Forms.MenuItem
        Me.MI_BrailleDisplayMode = New System.Windows.Forms.MenuItem
        Me.MI_Debug = New System.Windows.Forms.MenuItem
        Me.MI_DebugAlarms = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MI_Pronto)
        Me.MainMenu1.MenuItems.Add(Me.MI_Debug)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MI_Pronto
        '
        Me.MI_Pronto.MenuItems.Add(Me.MenuGames)
        Me.MI_Pronto.MenuItems.Add(Me.MenuSettings)
        Me.MI_Pronto.Text = "menu"
        '
        'MenuGames
        '
        Me.MenuGames.Enabled = False
        Me.MenuGames.Text = "&games"
        '
        'MenuSettings
        '
        Me.MenuSettings.MenuItems.Add(Me.MI_Signaling)
        Me.MenuSettings.MenuItems.Add(Me.MI_Braille)
        Me.MenuSettings.MenuItems.Add(Me.MI_Presentation)
        Me.MenuSettings.MenuItems.Add(Me.MI_Keyboard)
        Me.MenuSettings.MenuItems.Add(Me.MI_DateTime)
        Me.MenuSettings.MenuItems.Add(Me.MI_Power)
        Me.MenuSettings.MenuItems.Add(Me.MI_Profiles)
        Me.MenuSettings.MenuItems.Add(Me.MI_Memory)
        Me.MenuSettings.MenuItems.Add(Me.MI_BrailleDisplayMode)
        Me.MenuSettings.Text = "&settings"
        '
        'MI_Signaling
        '
        Me.MI_Signaling.Text = "signaling..."
        '
        'MI_Braille
        '
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlPresentation)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlCursor)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlDefaultCodes)
        Me.MI_Braille.MenuItems.Add(Me.MI_BrlStandardTables)
        Me.MI_Braille.MenuItems.Add(Me.MI_HideDots7and8)
        Me.MI_Braille.MenuItems.Add(Me.MI_ShowDots7and8)
        Me.MI_Braille.MenuItems.Add(Me.MI_MasterswitchCB_On)
        Me.MI_Braille.MenuItems.Add(Me.MI_MasterswitchCB_Off)
        Me.MI_Braille.Text = "&braille"
        '
        'MI_BrlPresentation
        '
        Me.MI_BrlPresentation.Text = "&presentation..."
        '
        'MI_BrlCursor
        '
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorRead)
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorEdit)
        Me.MI_BrlCursor.MenuItems.Add(Me.MI_BrlCursorGrade2)
        Me.MI_BrlCursor.Text = "&cursor"
        '
        'MI_BrlCursorRead
        '
        Me.MI_BrlCursorRead.Text = "for &reading..."
        '
        'MI_BrlCursorEdit
        '
        Me.MI_BrlCursorEdit.Text = "for &editing..."
        '
        'MI_BrlCursorGrade2
        '
        Me.MI_BrlCursorGrade2.Enabled = False
        Me.MI_BrlCursorGrade2.Text = "for &grade2-input..."
        '
        'MI_BrlDefaultCodes
        '
        Me.MI_BrlDefaultCodes.Text = "Default braille codes"
        '
        'MI_BrlStandardTables
        '
        Me.MI_BrlStandardTables.Text = "braille tables..."
        '
        'MI_HideDots7and8
        '
        Me.MI_HideDots7and8.Text = "hide dots 7 and 8"
        '
        'MI_ShowDots7and8
        '
        Me.MI_ShowDots7and8.Enabled = False
        Me.MI_ShowDots7and8.Text = "show dots 7 and 8"
        '
        'MI_MasterswitchCB_On
        '
        Me.MI_MasterswitchCB_On.Text = "activate masterswitch Computerbraille {sc}B9D1"
        '
        'MI_MasterswitchCB_Off
        '
        Me.MI_MasterswitchCB_Off.Enabled = False
        Me.MI_MasterswitchCB_Off.Text = "deactivate masterswitch Computerbraille  {sc}B9D2"
        '
        'MI_Presentation
        '
        Me.MI_Presentation.MenuItems.Add(Me.MI_MenuPresentation)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Accelerators)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Templates)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Password)
        Me.MI_Presentation.MenuItems.Add(Me.MI_Messages)
        Me.MI_Presentation.Text = "p&resentation"
        '
        'MI_MenuPresentation
        '
        Me.MI_MenuPresentation.Text = "&menu-shortcuts..."
        '
        'MI_Accelerators
        '
        Me.MI_Accelerators.Text = "acc&elerators..."
        '
        'MI_Templates
        '
        Me.MI_Templates.MenuItems.Add(Me.MI_MenuItem)
        Me.MI_Templates.MenuItems.Add(Me.MI_Button)
        Me.MI_Templates.MenuItems.Add(Me.MI_CheckBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_TextBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_TextBoxReadonly)
        Me.MI_Templates.MenuItems.Add(Me.MI_ListBox)
        Me.MI_Templates.MenuItems.Add(Me.MI_File)
        Me.MI_Templates.MenuItems.Add(Me.MI_Folder)
        Me.MI_Templates.Text = "&templates"
        '
        'MI_MenuItem
        '
        Me.MI_MenuItem.Text = "menuitem..."
        '
        'MI_Button
        '
        Me.MI_Button.Text = "&button..."
        '
        'MI_CheckBox
        '
        Me.MI_CheckBox.Text = "ch&eckbox..."
        '
        'MI_TextBox
        '
        Me.MI_TextBox.Text = "&textbox..."
        '
        'MI_TextBoxReadonly
        '
        Me.MI_TextBoxReadonly.Text = "textbox &readonly..."
        '
        'MI_ListBox
        '
        Me.MI_ListBox.Text = "l&istbox..."
        '
        'MI_File
        '
        Me.MI_File.Text = "file..."
        '
        'MI_Folder
        '
        Me.MI_Folder.Text = "folder..."
        '
        'MI_Password
        '
        Me.MI_Password.Text = "&passwordbox..."
        '
        'MI_Messages
        '
        Me.MI_Messages.Text = "me&ssages..."
        '
        'MI_Keyboard
        '
        Me.MI_Keyboard.Text = "&keyboard..."
        '
        'MI_DateTime
        '
        Me.MI_DateTime.Text = "&date and time..."
        '
        'MI_Power
        '
        Me.MI_Power.MenuItems.Add(Me.MI_AutoSuspend)
        Me.MI_Power.MenuItems.Add(Me.MI_Battery)
        Me.MI_Power.Text = "&power"
        '
        'MI_AutoSuspend
        '
        Me.MI_AutoSuspend.Text = "auto&suspend..."
        '
        'MI_Battery
        '
        Me.MI_Battery.Text = "&battery..."
        '
        'MI_Profiles
        '
        Me.MI_Profiles.Text = "&io-profiles..."
        '
        'MI_Memory
        '
        Me.MI_Memory.Enabled = False
        Me.MI_Memory.Text = "&memory"
        '
        'MI_BrailleDisplayMode
        '
        Me.MI_BrailleDisplayMode.Text = "brailledisplay-mode..."
        '
        'MI_Debug
        '
        Me.MI_Debug.MenuItems.Add(Me.MI_DebugAlarms)
        Me.MI_Debug.Text = "    "
        '
        'MI_DebugAlarms
        '
        Me.MI_DebugAlarms.Text = "Alarms"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = ""
        '
        'ProntoMainMenu
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 244)
        Me.ControlBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "ProntoMainMenu"
        Me.Text = "MainMenu"
        Me.ResumeLayout(False)

    End Sub

End Class
