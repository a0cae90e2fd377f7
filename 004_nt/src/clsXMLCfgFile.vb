' Keeps application settings in small XML files of the form configuration/section/element = text,
' and holds them in memory as flat "section>element" keys. Each file is opened once through a
' shared cache and kept as one clsXMLCfgFile instance, which callers read and write. A shared
' table of defaults, loaded from the Localize Defaults folder, answers GetConfigInfoStr lookups
' the file itself lacks. Changes stay in memory until SaveConfigInfo rewrites the whole file. The
' same file also holds a reloadable table of localized texts, an error log that gathers user
' messages, and a thread-stamped debug log.
Imports System.IO
Imports System.Text
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Reflection
Imports system.xml
Imports VarioLib

' Class to store and retrieve application-settings out of a XML file
Friend Class clsXMLCfgFile

    ' defines priority:file>defaults
    Private Shared XMLFiles As New ArrayList
    ''' <summary>
    ''' Defaults from every Defaults\*.xml file, keyed as "&lt;lowercase file base
    ''' name&gt;.&lt;section&gt;&gt;&lt;element&gt;", for example "display.Main&gt;Width".
    ''' </summary>
    Private Shared dict_default As New Dictionary(Of String, String)

    ''' <summary>
    ''' Set by every change to dict and cleared after a save; SaveConfigInfo writes only when it is
    ''' set or the file is missing.
    ''' </summary>
    Private NeedSave As Boolean
    Private ConfigFileName As String
    ''' <summary>
    ''' Values keyed "section&gt;element". SaveFile opens a new section element whenever the section
    ''' changes between neighbouring keys, so keys of one section must stay next to each other in
    ''' enumeration order; Insert keeps them so.
    ''' </summary>
    Private dict As New Dictionary(Of String, String)

    ''' <summary>
    ''' Drops every cached instance, so the next GetXmlFile re-reads the file from disk. Changes not
    ''' yet saved in the dropped instances are not written.
    ''' </summary>
    Friend Shared Sub Flush()
        XMLFiles.Clear()
    End Sub

    ' Eine bestimmte im Localize-Verzeichnis liegende Konfig-Datei oeffnen.
    Friend Shared Function GetLocalizeXmlFile(ByVal Filename As String) As clsXMLCfgFile
        Dim Fullname As String = Strings.Pathes.Localize(-1) & "\" & Filename
        Return GetXmlFile(Fullname)
    End Function

    ' Eine bestimmte im UserPath-Verzeichnis liegende Konfig-Datei oeffnen.
    Friend Shared Function GetUserXmlFile(ByVal Filename As String) As clsXMLCfgFile
        Dim Fullname As String = Strings.Pathes.User & "\" & Filename
        Return GetXmlFile(Fullname)
    End Function

    ' Eine bestimmte Konfig-Datei oeffnen.
    Friend Shared Function GetXmlFile(ByVal Fullname As String) As clsXMLCfgFile
        ' The cache is searched by the stored file name, compared case-insensitively. On a miss
        ' the file is opened, or created empty, and cached even when reading failed.
        Dim item As clsXMLCfgFile

        For Each item In XMLFiles
            If (item.ConfigFileName.ToLower() = Fullname.ToLower()) Then
                Return item
            End If
        Next

        item = New clsXMLCfgFile
        item.OpenConfigInfo(Fullname)
        XMLFiles.Add(item)
        Return item

    End Function


    ' read all existing default-files
    Friend Shared Sub init_defaults()

        ' Clearing first lets init_defaults be called again without Add failing on keys that are
        ' already there.
        dict_default.Clear()
        Dim di_loca As New DirectoryInfo(Strings.Pathes.Localize(-1) & "\Defaults")
        If Not di_loca.Exists() Then Exit Sub

        ' --- check Cfgdata
        Dim fileInfo() As FileInfo = di_loca.GetFiles("*.xml")
        If fileInfo.GetLength(0) > 0 Then
            For Each FiI As FileInfo In fileInfo
                Dim Xml As clsXMLCfgFile = clsXMLCfgFile.GetXmlFile(FiI.FullName)

                ' The prefix is the lowercase base name, so Defaults\Display.xml supplies defaults
                ' to any settings file whose base name is "display", whatever its case.
                Dim def_key As String = System.IO.Path.GetFileNameWithoutExtension(FiI.Name).ToLower()
                For Each actKey As String In Xml.dict.Keys
                    Dim value As String = ""
                    If Xml.dict.TryGetValue(actKey, value) Then dict_default.Add(def_key + "." + actKey, value)
                Next
            Next
        End If

        ' -- copy non-xml defaults into user-dir, if not existing
        fileInfo = di_loca.GetFiles()
        If fileInfo.GetLength(0) > 0 Then
            For Each FiI As FileInfo In fileInfo
                If FiI.Extension.ToLower() <> ".xml" Then
                    If Not File.Exists(Strings.Pathes.User & "\" & FiI.Name) Then
                        ' Non-XML files are copied only when missing, so a user's existing copy is
                        ' never overwritten.
                        FiI.CopyTo(Strings.Pathes.User & "\" & FiI.Name)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds dict so the new key follows the last existing key of its section. Example: with
    ''' order Main&gt;a, Main&gt;b, View&gt;c, inserting Main&gt;z gives Main&gt;a, Main&gt;b,
    ''' Main&gt;z, View&gt;c. If no key of that section exists, the new key goes at the end. A key
    ''' without "&gt;" gives an empty prefix that every key matches, so it is also appended at the
    ''' end.
    ''' </summary>
    Private Sub Insert(key As String, value As String)
        Dim ku_dict As New Dictionary(Of String, String)
        Dim el As KeyValuePair(Of String, String)
        Dim prefix As String = key.Substring(0, key.IndexOf(">") + 1)
        ' State: 0 = section not reached yet, 1 = inside its block, 2 = new key already placed.
        Dim last_was_subkey As Integer = 0

        For Each el In dict
            If (last_was_subkey = 0 AndAlso el.Key.StartsWith(prefix)) Then
                last_was_subkey = 1

            ElseIf (last_was_subkey = 1 AndAlso Not el.Key.StartsWith(prefix)) Then
                ' insert!
                ku_dict.Add(key, value)
                last_was_subkey = 2
            End If

            ku_dict.Add(el.Key, el.Value)
        Next
        If (last_was_subkey < 2) Then ku_dict.Add(key, value)
        dict = ku_dict
    End Sub

    Friend Function FileName() As String
        Return ConfigFileName
    End Function

    Public Function OpenConfigInfo(ByVal FileName As String) As Integer
        ' Names beginning with "\" are taken as they are. Any other name is placed under the
        ' directory of the running assembly's CodeBase.
        If FileName.StartsWith("\") Then
            ConfigFileName = FileName
        Else
            ' path my be relative to execution path
            ConfigFileName = System.IO.Path.GetDirectoryName([Assembly].GetExecutingAssembly().GetName().CodeBase)
            ConfigFileName = ConfigFileName & "\" & FileName
        End If
        ' A freshly opened file counts as unchanged, even when it was just created empty.
        NeedSave = False

        ' ensure existance
        Try
            ' Make sure directory exists!
            If Not (Directory.Exists(Path.GetDirectoryName(ConfigFileName))) Then Directory.CreateDirectory(Path.GetDirectoryName(ConfigFileName))
            ' Just create file if it doesn't exist.
            If Not (File.Exists(ConfigFileName)) Then SaveFile(ConfigFileName)
        Catch r As Exception
        End Try

        ' Now, open it.
        Try
            ' Errors from creating the directory or the empty file are ignored above. Any failure
            ' shows up here, is logged with the VB error number, and the method returns 1 instead
            ' of 0.
            ReadFile(ConfigFileName)
        Catch ex2 As Exception
            Try
                Globals.err_file.write("XML-Error " + Err.Number.ToString() + " when opening " + ConfigFileName, True)

            Catch ex3 As Exception
            End Try
            Return 1
        End Try
        Return 0
    End Function

    Private Function ReadFile(ByVal fname As String) As Integer
        Dim node_name As String
        Dim elem_name As String
        Dim ErrCode As Integer
        Dim sr As XmlTextReader
        ' OpenOrCreate makes an empty file if it is missing. Reading that empty file throws, and
        ' the catch below logs it and leaves dict empty.
        sr = New XmlTextReader(File.Open(fname, FileMode.OpenOrCreate))

        sr.WhitespaceHandling = WhitespaceHandling.All
        ' Element depth 1 is the section, depth 2 the setting, and a text node at depth 3 its
        ' value. Example: <configuration><Main><Width>800</Width></Main></configuration> gives
        ' "Main>Width" = "800". Whitespace arrives as Whitespace nodes, not Text, and an empty
        ' element has no text node, so neither adds a key.
        dict.Clear()
        node_name = ""
        elem_name = ""
        Try
            While (sr.Read())
                If sr.NodeType = XmlNodeType.Element And sr.Depth = 1 Then
                    node_name = sr.Name
                ElseIf sr.NodeType = XmlNodeType.Element And sr.Depth = 2 Then
                    elem_name = sr.Name
                ElseIf sr.NodeType = XmlNodeType.Text And sr.Depth = 3 Then
                    Try
                        ' A repeated section>element is logged and the first value is kept.
                        dict.Add(node_name & ">" & elem_name, sr.Value)
                    Catch ex4 As Exception
                        Globals.err_file.write("XML-Error in file '" & fname & "': ?double? item '" & node_name & ">" & elem_name & "'?", False)
                    End Try
                End If
            End While
        Catch rx As Exception
            ' A parse error stops the read but keeps the keys gathered so far.
            Globals.err_file.write("XML-Error in file '" & fname & "' msg: " & rx.Message & " stack; " & rx.StackTrace, False)
        End Try
        sr.Close()
        Return ErrCode
    End Function


    ' Ensure that file is written to disk.
    Public Sub SaveConfigInfo()
        Dim r As Integer
        ' The file is deleted before writing. If the delete fails, the method returns with
        ' NeedSave still set, so a later call tries again.
        If (NeedSave = True OrElse File.Exists(ConfigFileName) = False) Then
            If (File.Exists(ConfigFileName)) Then
                Try
                    File.Delete(ConfigFileName)
                Catch ex5 As Exception
                    Return
                End Try
            End If
            r = SaveFile(ConfigFileName)
            NeedSave = False

        End If
    End Sub

    Private Function SaveFile(ByVal fname As String) As Integer
        Dim ret_val As Integer
        Dim kv As KeyValuePair(Of String, String)
        Dim section As String
        Dim sektion_name As String
        Dim elem_name As String
        Dim wr As XmlTextWriter

        ' The file is written in UTF-16 with two-space indentation, under a single "configuration"
        ' root.
        wr = New XmlTextWriter(fname, System.Text.Encoding.Unicode)
        Try
            wr.IndentChar = " "c
            wr.Indentation = 2
            wr.Formatting = Formatting.Indented
            wr.WriteStartDocument()
            wr.WriteStartElement("configuration")

            section = ""

            For Each kv In dict
                ret_val = kv.Key.IndexOf(">"c)
                If ret_val >= 0 Then
                    sektion_name = kv.Key.Substring(0, ret_val)
                    elem_name = kv.Key.Substring(ret_val + 1)
                    ' Keys whose element part is blank, and keys with no ">", are not written.
                    If (String.IsNullOrEmpty(elem_name.Trim())) Then Continue For
                    ' A section change closes the open section element and opens a new one.
                    ' Sections must therefore be contiguous, or they would be written as repeated
                    ' elements.
                    If sektion_name <> section Then
                        If section <> "" Then
                            wr.WriteEndElement()
                            section = ""
                        End If

                        wr.WriteStartElement(sektion_name)
                        section = sektion_name
                    End If
                    wr.WriteElementString(elem_name, kv.Value)

                End If
            Next
            If (section <> "") Then
                ' Close the last open section
                wr.WriteEndElement()
            End If
            wr.WriteEndElement()

        Finally
            wr.Close()
        End Try
        ' The value returned is the ">" position within the last key, not a status code.
        Return ret_val
    End Function

    ' Return a configuration value
    '  (and set it to default, if not existing)
    Public Function GetOrInitString(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As String) As String
        ' A blank key returns the default without storing anything. Unlike GetConfigInfoStr, these
        ' GetOrInit methods never consult dict_default.
        If (String.IsNullOrEmpty(aKey.Trim())) Then Return aDefault

        Dim aFullKey As String = aSection & ">" & aKey
        Dim ret_val As String
        CheckElementName(aFullKey)

        ' Default value if anything goes wrong.
        ret_val = ""

        ' A missing key is stored with the default value and marked for saving, so the next save
        ' writes it into the file.
        If (dict.TryGetValue(aFullKey, ret_val) = False) Then
            Insert(aFullKey, aDefault)
            NeedSave = True
            Return aDefault
        End If


        Return ret_val
    End Function

    Public Function GetOrInitBool(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As Boolean) As Boolean
        Dim aFullKey As String = aSection & ">" & aKey
        Dim ret_val As String

        ' Default value if anything goes wrong.
        ret_val = ""
        CheckElementName(aFullKey)

        ' Then attempt to look it up.
        If (dict.TryGetValue(aFullKey, ret_val) = False) Then
            NeedSave = True
            If (aDefault) Then
                Insert(aFullKey, "true")
            Else
                Insert(aFullKey, "false")
            End If
            Return aDefault
        End If


        ' Only "true", in any case, counts as True; any other stored text gives False.
        Return ret_val.ToLower() = "true"
    End Function

    Public Function GetOrInitInt32(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As Int32) As Int32
        Dim ret_val As String
        Dim ret_val_i As Int32

        Dim aFullKey As String = aSection & ">" & aKey

        ' Default value if anything goes wrong.
        ret_val = ""
        CheckElementName(aFullKey)

        ' Then attempt to look it up.
        If (dict.TryGetValue(aFullKey, ret_val) = False) Then
            Insert(aFullKey, aDefault.ToString())
            NeedSave = True
            Return aDefault
        Else
            Try
                ' Text that does not convert gives 0, not aDefault. Example: "12abc" or "" returns
                ' 0, while "  42 " returns 42.
                ret_val_i = Convert.ToInt32(ret_val)
            Catch rx As Exception
                ret_val_i = 0
            End Try
        End If


        Return ret_val_i
    End Function

    ''' <summary>
    ''' Spaces, control characters and any character above "~" become "_", so keys stay usable as
    ''' XML element names. Example: "My Main&gt;Font Size" becomes "My_Main&gt;Font_Size". Since
    ''' "&gt;" is kept, the section/element split survives. Every accessor cleans its key this way,
    ''' so the same raw text always maps to the same stored key.
    ''' </summary>
    Private Sub CheckElementName(ByRef name As String)
        Dim rc As Char
        Dim sc As New StringBuilder

        Dim hat_subst As Boolean = False
        For Each rc In name
            If rc <= ChrW(32) OrElse rc > ChrW(126) Then
                sc.Append("_"c)
                hat_subst = True
            Else
                sc.Append(rc)
            End If
        Next
        If hat_subst = True Then name = sc.ToString()
    End Sub

    Public Function GetConfigInfoStr(ByVal aSection As String, ByVal aKey As String, ByVal aDefaultValue As String) As String
        Dim ret_val As String
        Dim aFullKey As String = aSection & ">" & aKey
        CheckElementName(aFullKey)
        ' Default value if anything goes wrong.
        ret_val = ""

        ' Then attempt to look it up.
        If (dict.TryGetValue(aFullKey, ret_val) = False) Then
            ' try defaults-dict if not found here
            aFullKey = System.IO.Path.GetFileNameWithoutExtension(ConfigFileName).ToLower() & "." & aFullKey
            ' The fallback key uses the same "<base name>.<key>" form as init_defaults. Example:
            ' in settings\Display.xml, a missing "Main>Width" is looked up as
            ' "display.Main>Width". Nothing is stored here and NeedSave is not changed.
            CheckElementName(aFullKey)
            If (dict_default.TryGetValue(aFullKey, ret_val) = False) Then
                Return aDefaultValue
            End If
        End If


        Return ret_val
    End Function

    Public Sub WriteConfigInfo(ByVal aSection As String, ByVal aKey As String, ByVal aValue As String)
        ' Delete whole section if both key and value are empty.
        If (aKey = "" AndAlso aValue = "") Then
            ' An empty key with an empty value removes the whole section. An empty key with a
            ' non-empty value is stored like any other key.
            Me.RemoveSection(aSection)
            Return
        End If

        Dim aFullKey As String = aSection & ">" & aKey
        CheckElementName(aFullKey)
        NeedSave = True

        ' A new key goes through Insert to keep its section contiguous; an existing key is updated
        ' in place.
        If (dict.ContainsKey(aFullKey) = False) Then
            Insert(aFullKey, aValue)
        Else
            ' Key might already exist.
            dict(aFullKey) = aValue
        End If

    End Sub
    Public Sub WriteConfigInfoBool(ByVal aSection As String, ByVal aKey As String, ByVal aValue As Boolean)
        If (aValue = True) Then WriteConfigInfo(aSection, aKey, "true") Else WriteConfigInfo(aSection, aKey, "false")
    End Sub
    Public Function RemoveConfigInfo(ByVal aSection As String, ByVal aKey As String) As Boolean
        Dim aFullKey As String = aSection & ">" & aKey
        ' ensure element-name is valid-char only
        CheckElementName(aFullKey)
        ' The file is marked for saving even when the key does not exist.
        NeedSave = True

        If (dict.ContainsKey(aFullKey)) Then
            ' fine, we've found it all. Let's nuke it.
            dict.Remove(aFullKey)
            Return True
        End If

        Return False
    End Function

    Public Function RemoveSection(ByVal aSection As String) As Boolean
        Dim actKey As String
        Dim aFullKey As String
        Dim retValue As Boolean = False
        ' The trailing ">" keeps section "Main" from also removing keys of "MainView".
        aFullKey = aSection + ">"
        ' ensure element-name is valid-char only
        CheckElementName(aFullKey)

        ' Keys are collected first because removing from a Dictionary while enumerating it throws.
        Dim remove_list As New List(Of String)
        For Each actKey In dict.Keys
            If actKey.StartsWith(aFullKey) Then remove_list.Add(actKey)
        Next

        ' Then attempt to delete it.
        For Each actKey In remove_list
            dict.Remove(actKey)
            retValue = True
        Next

        ' Saving is requested only when something was removed, but an earlier pending save is
        ' kept.
        NeedSave = NeedSave OrElse retValue
        Return retValue
    End Function

End Class

''' <summary>
''' Holds localized texts read from "ref=text" lines and reloads them whenever AppManager reports
''' that the same file was saved.
''' </summary>
Friend Class clsLocalTexts
    ''' <summary>
    ''' Entries are kept in file order. Lookups are linear, so for a repeated ref the first line
    ''' wins.
    ''' </summary>
    Private al As New ArrayList

    Private m_fullname As String = ""

    Public Sub New(ByVal FullName As String)
        If FullName <> "" Then
            Me.read_file(FullName)
            m_fullname = FullName
            ' The handler keeps this object referenced by AppManager until RemoveHandlers is
            ' called. With an empty name neither the read nor the handler happens.
            AddHandler AppManager.On_FileSaved, AddressOf Me.OnFileSaved
        End If
    End Sub


    Private Sub OnFileSaved(ByVal Filename As String)
        If (Filename.ToLower() = m_fullname.ToLower()) Then
            ' Fine, it is the filename I care about.
            al.Clear()
            Me.read_file(m_fullname)
        End If
    End Sub

    Public Function get_spell(ByVal orig As Char) As String
        Dim x As String = Me.find_text(orig.ToString())
        ' Looks up the character itself, then "#" plus its decimal code (for example "#228" for
        ' ä), and finally falls back to the character unchanged.
        If x Is Nothing Then x = Me.find_text("#" & AscW(orig).ToString())
        If x Is Nothing Then x = orig.ToString()
        Return x

    End Function

    Public Function get_text(ByVal ref As String, ByVal def_txt As String) As String
        Dim x As String = Me.find_text(ref)
        If x Is Nothing Then
            'scream!
            Globals.err_file.write(ref, False)
            x = def_txt
        End If
        Return x

    End Function

    Public Function get_list(ByVal ref As String, Optional ByVal quiet As Boolean = False) As ArrayList
        Dim ret_val As New ArrayList

        Dim series As String = Me.find_text(ref)
        Dim i As Integer = 0

        If (series Is Nothing) Then
            If Not quiet Then Globals.err_file.write(ref, False)
            Return ret_val
        End If

        While (i < series.Length)
            ' The text is split at commas and colons alike. Example: "a,b:c" gives a, b, c, and
            ' "a,,b" keeps an empty middle entry. A trailing separator adds no empty entry, and an
            ' empty text gives an empty list.
            Dim j As Integer = series.IndexOfAny(",:".ToCharArray(), i)
            If (j < 0) Then j = series.Length
            ret_val.Add(series.Substring(i, j - i))
            i = j + 1
        End While

        Return ret_val
    End Function

    Public Function get_array() As ArrayList
        ' Returns the live list, so callers see reloads, and their changes alter the lookup table.
        Return al
    End Function

    Public Function find_text(ByVal ref As String) As String
        Dim pli As TEXT_LIST_STRUCT
        For Each pl As Object In al
            pli = CType(pl, TEXT_LIST_STRUCT)
            ' The comparison is case-sensitive.
            If String.Compare(ref, pli.ref, False) = 0 Then Return pli.text
        Next
        Return Nothing
    End Function

    Private Function add_item(ByVal ref As String, ByVal text As String) As Integer
        Dim pli As TEXT_LIST_STRUCT
        pli.ref = ref
        pli.text = text
        al.Add(pli)

        Return 0
    End Function

    Private Function read_file(ByVal FullName As String) As Integer
        Dim rets As Integer = 0

        If Not File.Exists(FullName) Then
            Globals.err_file.write(FullName & " not found", True)
            Return rets
        End If

        Try
            Dim pli As TEXT_LIST_STRUCT
            ' Encoding.Default is the system's default code page, so the text file is expected in
            ' that encoding rather than UTF-8.
            Dim sr As StreamReader = New StreamReader(FullName, System.Text.Encoding.Default)

            Dim Text As String = sr.ReadLine()
            Dim engl_pos As Integer


            While (Text IsNot Nothing)
                If Text.Length > 0 Then
                    ' The search for "=" starts at index 1, so a ref may itself begin with "=".
                    ' Example: "==equal" gives ref "=" and text "equal". Lines without a later "="
                    ' are skipped.
                    engl_pos = Text.IndexOf("=", 1)
                Else
                    engl_pos = -1
                End If
                If engl_pos >= 0 Then
                    pli.ref = Text.Substring(0, engl_pos)
                    If (engl_pos + 1 < Text.Length) Then
                        pli.text = Text.Substring(engl_pos + 1)
                    Else
                        pli.text = ""
                    End If
                    Dim pos As Integer = 0
                    'Suche nach senkrecht Strichen: ein einzelner '|' beendet den Text, '||' wird uebersprungen
                    While True
                        pos = pli.text.IndexOf("|", pos)
                        If pos < 0 Then Exit While

                        ' A single "|" cuts off the rest as a comment, while "||" is skipped over
                        ' and kept as two characters. Example: "A=one||two|note" stores
                        ' "one||two".
                        If pos = pli.text.Length - 1 OrElse pli.text(pos + 1) <> "|"c Then
                            pli.text = pli.text.Substring(0, pos)
                            Exit While
                        End If

                        pos += 2
                    End While

                    add_item(pli.ref, pli.text)
                    ' The count of stored lines is returned; a missing file returns 0 after
                    ' logging it as a user message.
                    rets += 1
                End If
                Text = sr.ReadLine()
            End While
            sr.Close()
        Catch rx As Exception

            ' Read errors are shown to the user. Lines read before the error stay in the list.
            MessageBox.Show("The file '" & FullName & "' could not be read: " & rx.Message, "Warning!")
        End Try
        Return rets
    End Function

    Public Sub RemoveHandlers()
        RemoveHandler AppManager.On_FileSaved, AddressOf Me.OnFileSaved
    End Sub
End Class

' For maintaining application-errors
Friend Class clsErrorFile
    Friend Messages As String = ""
    Private fname As String

    Public Sub New(ByVal FName As String)
        Me.fname = FName
    End Sub

    Public Sub write(ByVal text As String, ByVal IsUserMessage As Boolean)

        ' User messages also collect in Messages for later display. Appending stops once the text
        ' reaches 1000 characters, but the last message appended can run past that.
        If IsUserMessage AndAlso Messages.Length < 1000 Then Messages = Messages + text + " "

        ' Each call opens the file in append mode, writes one timestamped line and closes it
        ' again, so the file is never held open between calls.
        Dim sw As New StreamWriter(fname, True)
        Dim aTime As Date = DateTime.GetLocalTime()
        Dim aText As String

        ' to have same date/time in each application
        aText = aTime.ToString("yyyy-MM-dd HH:mm:ss")
        aText = aText & " " + text & vbCrLf
        sw.Write(aText.ToCharArray())
        sw.Close()
    End Sub

End Class

' Class to save debug-information in a file
Friend Class clsLogFile

    Private fname As String

    Public Sub New(ByVal FName As String)
        Me.fname = FName
    End Sub

    Public Sub write(ByVal msg As String)
        ' A Static local in an instance method is kept per instance. Writes through one clsLogFile
        ' are therefore serialized across threads, but separate instances do not lock each other.
        Static lockobject As New Object

        If (String.IsNullOrEmpty(msg)) Then Return

        SyncLock lockobject
            Dim fs As FileStream
            Dim sw As StreamWriter
            Dim aTime As Date
            Dim m_Id As Integer
            Dim aText As String

            ' to have same date/time in each application
            Try
                ' Every line carries the local time and the managed thread ID in hex. Any I/O
                ' error is swallowed, so logging never throws to the caller.
                fs = New FileStream(fname, FileMode.Append)
                sw = New StreamWriter(fs, System.Text.Encoding.Default)
                aTime = Clock.LocalTime
                m_Id = System.Threading.Thread.CurrentThread.ManagedThreadId
                aText = aTime.ToString("dd.MM.yyyy HH:mm:ss")
                aText = aText + " (" + Hex(m_Id) + ")"
                aText = aText + " " + msg + vbCrLf
                sw.Write(aText.ToCharArray())
                sw.Close()
                fs.Close()
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

End Class
