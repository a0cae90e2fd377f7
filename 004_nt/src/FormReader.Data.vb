Imports System.Reflection
Imports System.Globalization

Partial Public Class FormReader

#Region "localization"
    ''' <summary>An empty section stands for the name of the object's class.</summary>
    Private Shared Function SectionOf(ByVal obj As Object, ByVal section As String) As String
        If String.IsNullOrEmpty(section) Then Return obj.GetType().Name
        Return section
    End Function

    ''' <summary>Public fields, instance and Shared, that can be written; for writing out also ReadOnly instance fields.</summary>
    Private Shared Function DataFields(ByVal obj As Object, Optional ByVal writing As Boolean = False) As List(Of FieldInfo)
        Dim l As New List(Of FieldInfo)
        For Each fi As FieldInfo In obj.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
            If (fi.IsInitOnly AndAlso (fi.IsStatic OrElse Not writing)) OrElse fi.IsLiteral Then Continue For
            Dim t As Type = fi.FieldType
            If t Is GetType(String) OrElse t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(Decimal) Then l.Add(fi)
        Next
        Return l
    End Function

    ''' <summary>
    ''' Fills the String fields of obj (Shared or not) from a section of a localize XML file; a
    ''' field without an entry keeps its built-in text. With Config.EditLocalize the missing
    ''' entries are written to the file for translators.
    ''' </summary>
    Public Shared Sub LocalizeStrings_Shared(ByVal obj As Object, ByVal xmlFile As String, ByVal section As String, ByVal reserved As Object)
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(xmlFile)
        section = SectionOf(obj, section)
        For Each fi As FieldInfo In DataFields(obj)
            If fi.FieldType IsNot GetType(String) Then Continue For
            Dim def As String = CStr(fi.GetValue(obj))
            If Config.EditLocalize Then
                fi.SetValue(obj, cfg.GetOrInitString(section, fi.Name, If(def, "")))
            Else
                fi.SetValue(obj, cfg.GetConfigInfoStr(section, fi.Name, def))
            End If
        Next
        If Config.EditLocalize Then cfg.SaveConfigInfo()
    End Sub

    Public Sub LocalizeStrings(ByVal obj As Object, ByVal xmlFile As String, ByVal section As String)
        LocalizeStrings_Shared(obj, xmlFile, section, Nothing)
    End Sub

    ''' <summary>
    ''' Reads "_name" (text in designer notation), "_name_Help" and "_name_Link" of an item from
    ''' the section; the designer text stays when there is none.
    ''' </summary>
    Private Shared Function LocalizeItem(ByVal cfg As clsXMLCfgFile, ByVal section As String, ByVal ld As clsLocData, ByVal text As String) As String
        Dim key As String = "_" & ld.Name
        If Config.EditLocalize Then
            text = cfg.GetOrInitString(section, key, text)
        Else
            text = cfg.GetConfigInfoStr(section, key, text)
        End If
        ld.help = cfg.GetConfigInfoStr(section, key & "_Help", ld.help)
        ld.link = cfg.GetConfigInfoStr(section, key & "_Link", ld.link)
        Return text
    End Function

    ''' <summary>Texts of the form's title, labels, buttons, check boxes and menu items from the section (default: the form's name).</summary>
    Public Sub LocalizeControls(ByVal xmlFile As String, Optional ByVal section As String = Nothing)
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(xmlFile)
        If String.IsNullOrEmpty(section) Then section = pF.Name
        pF.Text = cfg.GetConfigInfoStr(section, "_Text", pF.Text)
        For Each cc As clsControl In ctrls
            If TypeOf cc.C Is Label OrElse TypeOf cc.C Is ButtonBase Then
                cc.C.Text = LocalizeItem(cfg, section, cc.LocData, cc.C.Text)
            Else
                LocalizeItem(cfg, section, cc.LocData, "")
            End If
        Next
        SetLabels()
        For Each ld As clsLocData In MenuData.Values
            LocalizeMenuItem(cfg, section, ld)
        Next
        If Config.EditLocalize Then cfg.SaveConfigInfo()
    End Sub

    Private Sub LocalizeMenuItem(ByVal cfg As clsXMLCfgFile, ByVal section As String, ByVal ld As clsLocData)
        Dim raw As String = ld.Label
        If ld.accelerator <> "" Then raw &= " " & ld.accelerator
        If ld.shortcut <> "" Then raw &= "{sc}" & ld.shortcut
        ParseText(ld, LocalizeItem(cfg, section, ld, raw))
        ld.mi.Text = ld.Label
    End Sub

    ''' <summary>Localizes a menu built at run time; the items' texts are their names.</summary>
    Public Sub LocalizeAdditionalMenu(ByVal mi As MenuItem, ByVal xmlFile As String, ByVal section As String)
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(xmlFile)
        Dim ld As clsLocData = Item(mi)
        ld.Own = True
        LocalizeMenuItem(cfg, section, ld)
        For Each child As MenuItem In mi.MenuItems
            LocalizeAdditionalMenu(child, xmlFile, section)
        Next
        If Config.EditLocalize Then cfg.SaveConfigInfo()
    End Sub
#End Region

#Region "user data"
    ''' <summary>
    ''' Reads the public fields of obj (Shared or not) from a section of a user XML file; a field
    ''' without an entry keeps its value. Needs no Init.
    ''' </summary>
    Public Shared Sub ReadUserData(ByVal obj As Object, ByVal xmlFile As String, ByVal section As String)
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(xmlFile)
        section = SectionOf(obj, section)
        For Each fi As FieldInfo In DataFields(obj)
            Dim v As String = cfg.GetConfigInfoStr(section, fi.Name, Nothing)
            If v Is Nothing Then Continue For
            Try
                If fi.FieldType.IsEnum Then
                    fi.SetValue(obj, [Enum].Parse(fi.FieldType, v, True))
                Else
                    fi.SetValue(obj, Convert.ChangeType(v, fi.FieldType, CultureInfo.InvariantCulture))
                End If
            Catch ex As Exception
                Globals.err_file.write("ReadUserData: " & xmlFile & " " & section & ">" & fi.Name & " = '" & v & "'", False)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Writes the public fields of obj (Shared or not) to a section of a user XML file. ReadOnly
    ''' fields are written too but never read back (FileMetaData reads its Fullname through a writable twin).
    ''' </summary>
    Public Shared Sub WriteUserData(ByVal obj As Object, ByVal xmlFile As String, ByVal section As String)
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(xmlFile)
        section = SectionOf(obj, section)
        For Each fi As FieldInfo In DataFields(obj, True)
            Dim v As Object = fi.GetValue(obj)
            If v Is Nothing Then Continue For
            If TypeOf v Is Boolean Then
                cfg.WriteConfigInfoBool(section, fi.Name, CBool(v))
            Else
                cfg.WriteConfigInfo(section, fi.Name, Convert.ToString(v, CultureInfo.InvariantCulture))
            End If
        Next
        cfg.SaveConfigInfo()
    End Sub

    Public Shared Function RemoveUserDataSection(ByVal xmlFile As String, ByVal section As String) As Boolean
        Dim cfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(xmlFile)
        Dim r As Boolean = cfg.RemoveSection(section)
        cfg.SaveConfigInfo()
        Return r
    End Function
#End Region

#Region "hints"
    ''' <summary>
    ''' A short message on the braille line: it stays for the message timeout (or MinShowTime if
    ''' longer), then the active form is shown again. A key ends it early; with a callback the key
    ''' is taken as the answer OK, a timeout answers Cancel.
    ''' </summary>
    Public Class UnobtrusiveMessage
        Private Shared MsgOut As New Braille.clsBrlOutIfc
        Private Shared WithEvents Tmr As Timer
        Private Shared Callback As StandardDialogs.MsgBox.MsgBoxDone
        Private Shared _Active As Boolean = False

        Public Shared Sub Show(ByVal msg As String, ByVal type As StandardDialogs.MsgBox.enHintType, ByVal MinShowTime As Integer, ByVal callback_fn As StandardDialogs.MsgBox.MsgBoxDone, ByVal AllowChannelAssignment As Boolean)
            Dim st As MessageSettings.Message_Settings = MessageSettings.settings
            If Not st.ShowHints AndAlso callback_fn Is Nothing AndAlso type <= StandardDialogs.MsgBox.enHintType.hint Then Return
            Dim prefix As String = ""
            Select Case type
                Case StandardDialogs.MsgBox.enHintType.hint : prefix = MessageSettings.str.BrlPrefixHint
                Case StandardDialogs.MsgBox.enHintType.warning : prefix = MessageSettings.str.BrlPrefixWarning
                Case StandardDialogs.MsgBox.enHintType.alarm : prefix = MessageSettings.str.BrlPrefixAlarm
            End Select
            EndMessage(DialogResult.Abort, False)
            Callback = callback_fn
            MsgOut.simple_text = prefix & msg
            MsgOut.ResetCursor()
            _Active = True
            MsgOut.updateBrl(True)
            If Tmr Is Nothing Then Tmr = New Timer
            Tmr.Enabled = False
            Tmr.Interval = Math.Max(Math.Max(st.Timeout, MinShowTime), 1)
            Tmr.Enabled = st.HideAfterTimeout OrElse MinShowTime > 0
        End Sub

        Public Shared Function IsActive() As Boolean
            Return _Active
        End Function

        Private Shared Sub EndMessage(ByVal result As DialogResult, ByVal restore As Boolean)
            If Not _Active Then Return
            _Active = False
            If Tmr IsNot Nothing Then Tmr.Enabled = False
            Dim cb As StandardDialogs.MsgBox.MsgBoxDone = Callback
            Callback = Nothing
            If restore Then
                If ActiveForm Is Nothing Then Braille.clear_braille() Else GotInfo_Shared(True, False, False)
            End If
            If cb IsNot Nothing Then cb(result)
        End Sub

        Private Shared Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
            EndMessage(DialogResult.Cancel, True)
        End Sub

        ''' <summary>The scroll keys move through a long message; any other key ends it.</summary>
        Public Shared Sub ProntoKeyInfo(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            Dim dev As Braille.clsBrlOutDev = Braille.BrlDev_intern
            If ie.IsCommand(Keyboard.Commands.Scoll_Right) AndAlso MsgOut.JumpWindowRight(dev) Then
                consumed = True
            ElseIf ie.IsCommand(Keyboard.Commands.Scoll_Left) AndAlso MsgOut.JumpWindowLeft(dev) Then
                consumed = True
            Else
                consumed = Callback IsNot Nothing
                EndMessage(DialogResult.OK, True)
                Return
            End If
            MsgOut.updateBrl(True)
            If Tmr.Enabled Then
                Tmr.Enabled = False
                Tmr.Enabled = True
            End If
        End Sub

        Public Shared Sub PS2KeyInfo(ByVal e As Keyboard.clsPS2Keys)
            If Not e.IsMakeCode Then Return
            e.Handled = Callback IsNot Nothing
            EndMessage(DialogResult.OK, True)
        End Sub
    End Class
#End Region

End Class
