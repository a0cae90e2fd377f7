''' <summary>
''' Holds the Braille presentation settings for each control kind in shared fields and builds them
''' once in init. Each Presentation gets a section name and its allowed and mandatory placeholder
''' tokens. It takes default long and short templates from init, then has FormReader read localized
''' templates and user data for that section from controls.xml into its UserSettings. UserSettings
''' turns its template strings into item lists or templates through
''' StandardDialogs.SelectAndSortItems, checked against the parent's allowed list. PlaceholderNames
''' converts between the internal underscore tokens used in templates and their angle-bracket
''' display forms.
''' </summary>
Friend Class ControlsSettings

#Region "names of presentation elements"
    ''' <summary>
    ''' Each shared field is the display form of one internal token. The fields are writable, and
    ''' both conversion functions read them on every call, so changing one affects both directions.
    ''' </summary>
    Friend Class PlaceholderNames 'placeholders in Braille expressions
        Public Shared _CONTENT_ As String = "<content>"
        Public Shared _LABEL_ As String = "<label>"
        Public Shared _ACCELERATOR_ As String = "<accelerator>"
        Public Shared _STATUS_ As String = "<status>"
        Public Shared _SHORTCUT_ As String = "<shortcut>"
        Public Shared _MENUNAME_ As String = "<menuname>"
        Public Shared _PATH_ As String = "<path>"
        Public Shared _SIZE_ As String = "<size>"
        Public Shared _DATE_ As String = "<date>"
        Public Shared _CODEINDICATOR_ As String = "<codeindicator>"
        Public Shared _ELEMENTCOUNT_ As String = "<count>"
        Public Shared _ELEMENTINDEX_ As String = "<index>"
        Public Shared _ELEMENTTYPE_ As String = "<type>"

        ''' <summary>
        ''' Replaces each internal token with its display form, so "_LABEL_ |s_STATUS_" becomes
        ''' "&lt;label&gt; |s&lt;status&gt;". Tokens not listed here, such as _AUX1_, pass through
        ''' unchanged. A Nothing argument throws on the first Replace.
        ''' </summary>
        Shared Function ToLocalizedNames(ByVal str As String) As String
            str = str.Replace("_CONTENT_", PlaceholderNames._CONTENT_)
            str = str.Replace("_LABEL_", PlaceholderNames._LABEL_)
            str = str.Replace("_ACCELERATOR_", PlaceholderNames._ACCELERATOR_)
            str = str.Replace("_STATUS_", PlaceholderNames._STATUS_)
            str = str.Replace("_SHORTCUT_", PlaceholderNames._SHORTCUT_)
            str = str.Replace("_MENUNAME_", PlaceholderNames._MENUNAME_)
            str = str.Replace("_PATH_", PlaceholderNames._PATH_)
            str = str.Replace("_SIZE_", PlaceholderNames._SIZE_)
            str = str.Replace("_DATE_", PlaceholderNames._DATE_)
            str = str.Replace("_CODEINDICATOR_", PlaceholderNames._CODEINDICATOR_)
            str = str.Replace("_ELEMENTCOUNT_", PlaceholderNames._ELEMENTCOUNT_)
            str = str.Replace("_ELEMENTINDEX_", PlaceholderNames._ELEMENTINDEX_)
            str = str.Replace("_ELEMENTTYPE_", PlaceholderNames._ELEMENTTYPE_)
            Return str
        End Function
        ''' <summary>
        ''' Reverses ToLocalizedNames, so "&lt;label&gt; |s&lt;status&gt;" goes back to "_LABEL_
        ''' |s_STATUS_". Any literal "&lt;label&gt;" already present in the text is also turned into
        ''' a token.
        ''' </summary>
        Shared Function ToInternalNames(ByVal str As String) As String
            str = str.Replace(PlaceholderNames._CONTENT_, "_CONTENT_")
            str = str.Replace(PlaceholderNames._LABEL_, "_LABEL_")
            str = str.Replace(PlaceholderNames._ACCELERATOR_, "_ACCELERATOR_")
            str = str.Replace(PlaceholderNames._STATUS_, "_STATUS_")
            str = str.Replace(PlaceholderNames._SHORTCUT_, "_SHORTCUT_")
            str = str.Replace(PlaceholderNames._MENUNAME_, "_MENUNAME_")
            str = str.Replace(PlaceholderNames._PATH_, "_PATH_")
            str = str.Replace(PlaceholderNames._SIZE_, "_SIZE_")
            str = str.Replace(PlaceholderNames._DATE_, "_DATE_")
            str = str.Replace(PlaceholderNames._CODEINDICATOR_, "_CODEINDICATOR_")
            str = str.Replace(PlaceholderNames._ELEMENTCOUNT_, "_ELEMENTCOUNT_")
            str = str.Replace(PlaceholderNames._ELEMENTINDEX_, "_ELEMENTINDEX_")
            str = str.Replace(PlaceholderNames._ELEMENTTYPE_, "_ELEMENTTYPE_")
            Return str
        End Function
        ''' <summary>
        ''' Returns 16 internal names: the 13 handled by the conversions plus _AUX1_ to _AUX3_,
        ''' which have no display form here. A new array is built on each call.
        ''' </summary>
        Shared Function GetNames() As String()
            Return "_CONTENT_,_LABEL_,_ACCELERATOR_,_STATUS_,_SHORTCUT_,_MENUNAME_,_PATH_,_SIZE_,_DATE_,_CODEINDICATOR_,_ELEMENTCOUNT_,_ELEMENTINDEX_,_ELEMENTTYPE_,_AUX1_,_AUX2_,_AUX3_".Split(","c)
        End Function
    End Class
#End Region

#Region "settings"

    Friend Class Presentation

        'not affected by user-settings
        Friend Brl_Allowed As String 'can be any combination of _LABEL_, _CONTENT_, etc   
        Friend Brl_Mandatory As String   'any combination of _LABEL_, _CONTENT_, etc that MUST be present in a valid template
        Friend SectionName As String

        'affected by user-settings
        Public Brl_Default As String 'current default braille
        Public BrlShort_Default As String 'current default brailleshort

        ''' <summary>
        ''' Created in the constructor with a back-reference to this object, so its item conversions
        ''' can read Brl_Allowed.
        ''' </summary>
        Friend current As UserSettings

        Friend Sub New(ByVal SectionName As String, ByVal Brl_Allowed As String, ByVal Brl_Mandatory As String)
            Me.SectionName = SectionName
            Me.Brl_Allowed = Brl_Allowed
            Me.Brl_Mandatory = Brl_Mandatory

            Me.current = New Presentation.UserSettings(Me)
        End Sub


        ''' <summary>
        ''' The steps run in a fixed order. First the caller's defaults are set. Then localized
        ''' templates are read from XML_LocFile. Then the defaults are copied into current. Finally
        ''' user data from XML_UserFile is read into current, so any value ReadUserData does not set
        ''' keeps its default.
        ''' </summary>
        Friend Sub Localize(ByVal Brl As String, Optional ByVal BrlShort As String = "")
            Brl_Default = Brl
            BrlShort_Default = BrlShort

            'Reads the Braille/BrailleShort templates from controls.xml
            FormReader.LocalizeStrings_Shared(Me, ControlsSettings.XML_LocFile, Me.SectionName, Nothing)

            'loads the user data from controls.xml
            current.Braille = Brl_Default
            current.Braille_Short = BrlShort_Default
            FormReader.ReadUserData(current, ControlsSettings.XML_UserFile, Me.SectionName)
        End Sub

        Friend Class UserSettings
            Public Braille As String
            Public Braille_Short As String
            Private MyParent As Presentation

            Public Sub New(ByVal Parent As Presentation)
                Me.MyParent = Parent
            End Sub

            Friend Function BrailleItems() As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)
                Return StandardDialogs.SelectAndSortItems.ConvertData(Braille, MyParent.Brl_Allowed)
            End Function
            ''' <summary>
            ''' Checks against the same Brl_Allowed list as the long template, because there is no
            ''' separate allowed list for the short form.
            ''' </summary>
            Friend Function Braille_Short_Items() As List(Of StandardDialogs.SelectAndSortItems.PresentationItem)
                Return StandardDialogs.SelectAndSortItems.ConvertData(Braille_Short, MyParent.Brl_Allowed)
            End Function
            ''' <summary>
            ''' Derived from Braille on every read, so it follows any later change to that field.
            ''' </summary>
            Public ReadOnly Property Braille_Template() As String
                Get
                    Return StandardDialogs.SelectAndSortItems.ConvertDataToTemplate(Me.Braille)
                End Get
            End Property
            Public ReadOnly Property Braille_Short_Template() As String
                Get
                    Return StandardDialogs.SelectAndSortItems.ConvertDataToTemplate(Me.Braille_Short)
                End Get
            End Property
        End Class

     
    End Class

    ''' <summary>
    ''' Localization and user data both use the same file name. Localize reads the section named by
    ''' SectionName from it in both steps.
    ''' </summary>
    Friend Shared XML_LocFile As String = "controls.xml"
    Friend Shared XML_UserFile As String = "controls.xml"

    ''' <summary>
    ''' These stay Nothing until init runs, so init must be called before any of these shared fields
    ''' are read.
    ''' </summary>
    Friend Shared BT_Settings As Presentation
    Friend Shared BTTitle_Settings As Presentation

    Friend Shared CB_Settings As Presentation

    Friend Shared TB_Settings As Presentation
    Friend Shared TBReadonly_Settings As Presentation

    Friend Shared LB_Settings As Presentation

    Friend Shared FLB_File_Settings As Presentation
    Friend Shared FLB_Folder_Settings As Presentation

    Friend Shared Menu_Settings As Presentation

    Friend Shared Sub init()
        ' A Static local keeps its value across calls, so later calls return at once. done is set
        ' only at the end, so if any step throws, the next call starts over and rebuilds every
        ' field.
        Static done As Boolean = False
        If done Then Return
        
        Dim tmpStr As String
        ' Inserted between the segments of every default template built below.
        Dim s1 As String = "|s"

        ' A button allows the label and accelerator and requires the label. The screenreader style
        ' puts the localized ID first; the other style places the literal word Button between the
        ' label and the accelerator.
        BT_Settings = New Presentation("Button", "_LABEL_,_ACCELERATOR_", "_LABEL_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.ButtonControl.BrlID_button + s1 + "_ACCELERATOR_ " + s1 + "_LABEL_"
        Else
            tmpStr = "_LABEL_ " + s1 + "Button " + s1 + "_ACCELERATOR_"
        End If
        ' No short template is passed, so BrlShort_Default becomes an empty string. The same holds
        ' for TitleButton, CheckBox, both TextBox kinds and MenuItem.
        BT_Settings.Localize(tmpStr)

        BTTitle_Settings = New Presentation("TitleButton", "_LABEL_", "_LABEL_")
        tmpStr = "_LABEL_"
        BTTitle_Settings.Localize(tmpStr)

        ' A checkbox requires _STATUS_ rather than the label.
        CB_Settings = New Presentation("CheckBox", "_LABEL_,_STATUS_,_ACCELERATOR_", "_STATUS_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.CheckboxControl.BrlID_checkbox + s1 + "_STATUS_ " + s1 + "_ACCELERATOR_ " + s1 + "_LABEL_"
        Else
            tmpStr = "_LABEL_ " + s1 + "_STATUS_"
        End If
        CB_Settings.Localize(tmpStr)

        ' _CODEINDICATOR_ is allowed only outside the screenreader style, and neither TextBox kind
        ' has a mandatory token.
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            TB_Settings = New Presentation("TextBox", "_LABEL_,_ACCELERATOR_", "")
            tmpStr = Strings.TextboxControl.BrlID_textbox + s1 + "_ACCELERATOR_ " + s1 + "_LABEL_"
        Else
            TB_Settings = New Presentation("TextBox", "_LABEL_,_ACCELERATOR_,_CODEINDICATOR_", "")
            tmpStr = "_LABEL_ " + s1 + "_CODEINDICATOR_ "
        End If
        TB_Settings.Localize(tmpStr)

        TBReadonly_Settings = New Presentation("TextBoxReadonly", "_LABEL_,_ACCELERATOR_", "")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.TextboxControl.BrlID_textboxReadonly + s1 + "_ACCELERATOR_ " + s1 + "_LABEL_"
        Else
            tmpStr = "_LABEL_ "
        End If
        TBReadonly_Settings.Localize(tmpStr)

        ' _CONTENT_ is required and serves alone as the short template in both styles. In the
        ' screenreader template the label token is wrapped in angle brackets, which
        ' ToLocalizedNames turns into "<<label>>".
        LB_Settings = New Presentation("ListBox", "_CONTENT_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_", "_CONTENT_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.ListboxControl.BrlID_listbox + s1 + "_CONTENT_ " + s1 + "<_LABEL_> " + s1 + "_ACCELERATOR_"
            LB_Settings.Localize(tmpStr, "_CONTENT_")
        Else
            LB_Settings.Localize("_LABEL_ " + s1 + "_CONTENT_", "_CONTENT_")
        End If

        FLB_File_Settings = New Presentation("FileListBox_File", "_CONTENT_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", "_CONTENT_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.FilelistboxControl.BrlID_filelist + s1 + "_ELEMENTTYPE_ " + s1 + Strings.FilelistboxControl.BrlID_file + s1 + "_CONTENT_ " + s1 + "_SIZE_ " + s1 + "_DATE_ " + s1 + "path:_PATH_ " + s1 + "<_LABEL_> " + s1 + "_ACCELERATOR_"
            ' The screenreader style passes the full template as both the long and the short
            ' default. The other style's short default is the long one without the leading label.
            FLB_File_Settings.Localize(tmpStr, tmpStr)
        Else
            FLB_File_Settings.Localize("_LABEL_ " + s1 + "_CONTENT_ " + s1 + "_SIZE_ " + s1 + "_DATE_ " + s1 + "path: _PATH_", "_CONTENT_ " + s1 + "_SIZE_ " + s1 + "_DATE_ " + s1 + "path: _PATH_")
        End If

        ' Folder entries share the file entry's allowed and mandatory lists, but their defaults
        ' omit size and path.
        FLB_Folder_Settings = New Presentation("FileListBox_Folder", "_CONTENT_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", "_CONTENT_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.FilelistboxControl.BrlID_filelist + s1 + "_ELEMENTTYPE_ " + s1 + Strings.FilelistboxControl.BrlID_folder + s1 + "_CONTENT_ " + s1 + "_DATE_ " + s1 + "<_LABEL_> " + s1 + "_ACCELERATOR_"
            FLB_Folder_Settings.Localize(tmpStr, tmpStr)
        Else
            FLB_Folder_Settings.Localize("_LABEL_ " + s1 + "_CONTENT_ " + s1 + "(folder) " + s1 + "_DATE_", "_CONTENT_ " + s1 + "(folder) " + s1 + "_DATE_")
        End If

        ' Menu items require the label. _MENUNAME_ appears only in the non-screenreader default.
        Menu_Settings = New Presentation("MenuItem", "_LABEL_,_MENUNAME_,_ACCELERATOR_,_STATUS_,_SHORTCUT_,_ELEMENTINDEX_,_ELEMENTCOUNT_", "_LABEL_")
        If Config.UI_Style = Config.enUI_Style.screenreader Then
            tmpStr = Strings.MenuControl.BrlID_menu + s1 + "_ACCELERATOR_ " + s1 + "_LABEL_ " + s1 + "_STATUS_ " + s1 + "_SHORTCUT_"
        Else
            tmpStr = "_MENUNAME_ " + s1 + "_LABEL_ " + s1 + "_ACCELERATOR_ " + s1 + "_STATUS_ " + s1 + "_SHORTCUT_"
        End If
        Menu_Settings.Localize(tmpStr)
        done = True
    End Sub
#End Region

End Class
