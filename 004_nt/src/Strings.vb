' Keeps the default user-interface texts and the device folder layout in one place, together with
' small string helpers for paths, word extraction and integer parsing. Each nested text class
' holds its defaults as writable Shared fields. init passes an instance of every one of them, with
' the Strings.xml file name, to FormReader.LocalizeStrings_Shared. It then collects the numbered
' placeholders and overrides the day names, month names and date/time patterns of
' Config.CultureInfo from a CultureInfo.XML file in the localize folder. Only after that does init
' hand the culture to the date-time settings, and the two word helpers rely on one set of break
' characters kept both as a string and as a Select Case.
Imports VarioLib

Public Class Strings

    ''' <summary>
    ''' The file name shared by every FormReader call in init and by LoadPlaceholders, so all text
    ''' classes and the placeholder list are read from the same file; LoadPlaceholders receives it
    ''' as a parameter that carries the same name.
    ''' </summary>
    Private Const XMLFilename As String = "Strings.xml"

    ''' <summary>
    ''' Folder locations are Shared ReadOnly strings, computed once when the class is first used;
    ''' the static helpers below split and test path strings, using System.IO.Path only for the
    ''' file-name and directory parts.
    ''' </summary>
    Public Class Pathes
        'base folder of resource-files
        Public Shared ReadOnly Local As String = VarioLib.Utilities.VarioUltraDirectory
        ''' <summary>
        ''' Both base directories are copied from VarioLib.Utilities at type initialisation, so a
        ''' later change of those values is not reflected in these fields or in anything built from
        ''' them.
        ''' </summary>
        Public Shared ReadOnly User As String = VarioLib.Utilities.UserDirectory
        ''' <summary>
        ''' Root-level device folders are written with a leading backslash and no drive letter;
        ''' IsRemovableStorageMedium compares only against StorageCard, Stick and Harddisk from this
        ''' group.
        ''' </summary>
        Public Shared ReadOnly Flashdisk As String = "\Flashdisk"
        Public Shared ReadOnly StorageCard As String = "\Storage Card"
        Public Shared ReadOnly Harddisk As String = "\Hard Disk"
        Public Shared ReadOnly DiskOnChip As String = "\DiskOnChip"
        Public Shared ReadOnly Stick As String = "\Stick"

        'Sub-Directories
        Friend Shared ReadOnly Speech As String = Local & "\Speech"
        ''' <summary>
        ''' Shared field initialisers run in declaration order, so Local must stay declared above
        ''' these fields; if it were moved below them, the concatenations would start from Nothing
        ''' and yield e.g. "\Braille".
        ''' </summary>
        Friend Shared ReadOnly Braille As String = Local & "\Braille"
        Public Shared ReadOnly Beep As String = Local & "\Beep"
        Public Shared ReadOnly Help As String = Local & "\Help"
        Public Shared ReadOnly Grade2 As String = Local & "\Grade2"
        ''' <summary>
        ''' Unlike its neighbours, Temp is not built on Local; it is a root-level path like the
        ''' device folders above.
        ''' </summary>
        Public Shared ReadOnly Temp As String = "\Temp"
        Friend Shared ReadOnly KeySim As String = Local & "\KeySim"
        '=================================================================================================================================

        Public Shared Function Localize(Optional ByVal language As Integer = -1) As String
            ' A negative language, including the default -1, is replaced by Config.DeviceLanguage.
            ' Example: language 7 yields Local & "\" & Config.LocalizeFolder & "\7".
            ' LoadCultureInfo calls this without an argument and so always reads the
            ' device-language folder.
            If language < 0 Then language = Config.DeviceLanguage
            Return Local & "\" & Config.LocalizeFolder & "\" & language.ToString
        End Function

        ''' <summary>
        ''' Builds the parser folder below Speech for a language number, e.g. 3 gives Speech &amp;
        ''' "\Parser\3"; unlike Localize there is no default, so the caller must supply the
        ''' language.
        ''' </summary>
        Public Shared Function SpeechParser(ByVal language As Integer) As String
            Return Speech & "\Parser\" & language.ToString
        End Function

        ''' <summary>
        ''' Returns the part after the last directory separator, e.g. "\Storage Card\doc.txt" gives
        ''' "doc.txt"; get_ext uses it so a dot in a folder name is never taken as an extension.
        ''' </summary>
        Public Shared Function filename(ByVal fullname As String) As String
            filename = System.IO.Path.GetFileName(fullname)
        End Function

        ''' <summary>
        ''' GetDirectoryName returns "\" for a file directly in the root, and that case is turned
        ''' into an empty string: "\file.txt" gives "", while "\Stick\a.txt" gives "\Stick".
        ''' </summary>
        Public Shared Function parent_path(ByVal fullname As String) As String
            parent_path = System.IO.Path.GetDirectoryName(fullname)
            If parent_path = "\" Then
                parent_path = ""
            End If
        End Function

        ''' <summary>
        ''' Strips the extension found by get_ext together with its dot. When get_ext reports none
        ''' (no dot, only a leading dot, or more than four characters), the name comes back
        ''' unchanged. Example: "notes.html" has ext "html", so Substring(0, 10 - 4 - 1) gives
        ''' "notes", while "archive.backup" is returned as it is.
        ''' </summary>
        Public Shared Function remove_ext(ByVal fname As String) As String
            Dim extension As String = Pathes.get_ext(fname)
            If extension = "" Then
                Return fname
            Else
                ' The extra -1 removes the dot itself; this relies on get_ext returning exactly
                ' the text after the last dot of the name.
                Return fname.Substring(0, fname.Length - extension.Length - 1)
            End If
        End Function

        ''' <summary>
        ''' Treats only the text after the last dot of the bare file name as an extension, and only
        ''' when it has at most four characters. Examples: "report.txt" gives "txt"; ".profile"
        ''' gives "" because the dot is at index 0; "data.backup" gives "" because "backup" has six
        ''' characters; "name." gives "" because nothing follows the dot.
        ''' </summary>
        Public Shared Function get_ext(ByVal fname As String) As String
            Dim f As String = Pathes.filename(fname)
            Dim x As Integer = f.LastIndexOf("."c)
            ' x <= 0 covers both "no dot" (-1) and a name whose only dot is its first character; a
            ' trailing dot reaches Substring with x + 1 equal to the length, which yields an empty
            ' string.
            If x <= 0 OrElse x + 1 > f.Length Then
                Return ""
            Else
                Dim ext As String = f.Substring(x + 1)
                ' The four-character limit keeps longer suffixes, such as "backup" in
                ' "data.backup", from being treated as extensions, so remove_ext leaves them in
                ' place.
                If ext.Length <= 4 Then
                    Return ext
                Else
                    Return ""
                End If
            End If
        End Function

        ''' <summary>
        ''' Checks if a path is a storage-medium.
        ''' </summary>
        ''' <returns>true, if path is a storage-medium. Otherwise false.</returns>
        ''' <param name="path">A path.</param>
        ''' <param name="StorageMediumPath">This optional parameter returns the storage-medium of the given path</param>
        ''' <remarks>Storage-Medium can be "\Storage-Card" or or "\Stick" or "\Stick1". If path is e.g. "\Stick1" the parameter StorageMediumPath will return "\Stick1". If path is e.g. a file or a directory of the storage-medium, the parameter StorageMediumPath will return e.g. "\Storage Card". </remarks>
        Public Shared Function IsRemovableStorageMedium(ByVal path As String, Optional ByRef StorageMediumPath As String = Nothing) As Boolean
            ' Paths are compared case-insensitively by lowering both sides; only these three roots
            ' are checked, so paths under Flashdisk, DiskOnChip, Local or User return False.
            Dim StoragePathes() As String = New String() {StorageCard.ToLower, Stick.ToLower, Harddisk.ToLower}
            Dim StoragePath As String
            Dim p As String = path.ToLower
            For Each StoragePath In StoragePathes
                If p.StartsWith(StoragePath) Then
                    ' A match is either the exact root or the root followed by a separator, which
                    ' keeps "\Sticker" from counting as "\Stick". The medium path is cut from the
                    ' original path, so its casing is preserved: "\STICK\a.txt" yields "\STICK".
                    If p.Length = StoragePath.Length OrElse p.Chars(StoragePath.Length) = "\"c Then
                        ' StorageMediumPath is written only when the caller passes a non-Nothing
                        ' string in; a caller who omits the optional argument, or passes a
                        ' variable holding Nothing, gets only the Boolean.
                        If StorageMediumPath IsNot Nothing Then StorageMediumPath = path.Substring(0, StoragePath.Length)
                        Return True
                    Else
                        ' A single digit directly after the root is accepted as a numbered
                        ' instance: "\Stick1\data\a.txt" passes because character 7 is a
                        ' backslash, and StorageMediumPath becomes "\Stick1". Two digits, as in
                        ' "\Stick12", fail both tests and the loop moves on to the next root.
                        If Char.IsDigit(p.Chars(StoragePath.Length)) Then
                            If p.Length = StoragePath.Length + 1 OrElse p.Chars(StoragePath.Length + 1) = "\"c Then
                                If StorageMediumPath IsNot Nothing Then StorageMediumPath = path.Substring(0, StoragePath.Length + 1)
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
            ' Reached when no root matched, which includes an empty path, since none of the roots
            ' is a prefix of an empty string.
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Fields here and in the text classes below are Shared but not ReadOnly, so their values can
    ''' be replaced at run time; the literals are the values in force before anything assigns them.
    ''' </summary>
    Public Class General
        Public Shared Msg_OutOfMemory As String = "out of memory"
        Friend Shared Msg_UnknownWindow As String = "Destroy unknown window?"
        Friend Shared Msg_ConnectingToUSB As String = "Connecting to USB"
        Friend Shared Msg_DayLightTimeChanged As String = "Clock has been adjusted according daylight-time."
        Public Shared Msg_NoHelpAvailable As String = "no help available"
        Public Shared Msg_KeyboardLocked As String = "keyboard locked"
        Public Shared Msg_KeyboardUnlocked As String = "keyboard unlocked"
        Public Shared Msg_KeyboardBrailleMode As String = "braille"
        Public Shared Msg_KeyboardQwertMode As String = "qwert"
        Public Shared Msg_Error_KeyboardIsLocked As String = "keyboard is locked. Use keys S2 and S3 to unlock!"
        Public Shared Msg_CouldNotAccessSerialPort As String = "could not access the serial port!"
        Public Shared Msg_StorageMediaIsWriteprotected As String = "Storagemedia is write-protected"
        Public Shared Msg_StorageCardIsWriteprotected As String = "Storage Card is write-protected"
        Public Shared Msg_HardwareIsNotSupported As String = "This hardware is not supported!"
        ''' <summary>
        ''' Several messages carry underscore-delimited tokens such as _X_, _MIN_, _MAX_ and
        ''' _MEDIUM_ as literal text; nothing in this class fills them in.
        ''' </summary>
        Public Shared Msg_AvailableMemory As String = "available memory _X_ kilobyte"
        Public Shared Msg_ValueOutOfValidRange_MIN_to_MAX_ As String = "Invalid value. Input a value from _MIN_ to _MAX_!"
        Public Shared Msg_InvalidInput As String = "Invalid input!"
        Public Shared Msg_Storage_MEDIUM_NotAvailable As String = "Storagemedium _MEDIUM_ is not available"
        Public Shared Msg_PathNotAllowedForSaving As String = "The selected path is not allowed for saving!"
        Public Shared Sp_Messagebox As String = "Messagebox"
        Public Shared Sp_Accelerator As String = "accelerator"
        Public Shared Brl_AccelPrefix As String = ""
        Public Shared Brl_AccelPostfix As String = ""
        Public Shared PasswordCharacter As String = "*"
        Public Shared BrailleCodeName_ComputerBraille As String = "Computer Braille"
        Public Shared Approximately As String = "approx. "
    End Class

    ''' <summary>
    ''' Button captions, passed to FormReader in init like every other text class.
    ''' </summary>
    Public Class Buttons
        Public Shared OK As String = "OK"
        Public Shared Cancel As String = "Cancel"
        Public Shared Save As String = "save"
        Public Shared Yes As String = "yes"
        Public Shared No As String = "no"
        Public Shared YesAll As String = "yes all"
    End Class

    ''' <summary>
    ''' Date and time formats stored as token templates. The _sp and _brl pairs differ in the tokens
    ''' they combine; for example, the _brl date joins _WEEKDAY_ with _DATESHORT_, while the _sp one
    ''' uses only _DATELONG_.
    ''' </summary>
    Public Class DateTime
        Public Shared time_H_M_S_sp As String = "_TIMESHORT_"
        Public Shared time_H_M_S_brl As String = "_TIMELONG_"
        Public Shared date_WEEKDAY_D_M_Y_sp As String = "_DATELONG_"
        Public Shared date_WEEKDAY_D_M_Y_brl As String = "_WEEKDAY_ _DATESHORT_"
        ''' <summary>
        ''' Timespan templates in three granularities, from days down to minutes, each spelling out
        ''' its units around the _D_, _H_, _M_ and _S_ tokens.
        ''' </summary>
        Public Shared timespan_D_H_M_S_sp As String = "_D_ days _H_ hours, _M_ minutes and _S_ seconds"
        Public Shared timespan_H_M_S_sp As String = "_H_ hours _M_ minutes and _S_ seconds"
        Public Shared timespan_M_S_sp As String = "_M_ minutes and _S_ seconds"
        Public Shared Msg_InvalidDatePattern As String = "Invalid date-pattern. Use 'd' or 'dd' for the day-of-month, 'M' ... 'MMMM' for the month and 'y' ... 'yyyy' for the year."
        Public Shared Msg_InvalidTimePattern As String = "Invalid time-pattern. Use 'h' or 'hh' for hours on a 12-hour-clock, 'H' or 'HH' for a 24-hour-clock, 'm' or 'mm' for the minutes and optional 's' or 's' for the seconds."
        Public Shared Msg_CouldntSetDateTime As String = "Date and time couldn't be set!"
    End Class
    ''' <summary>
    ''' The short BrlID and SpID codes of the control classes below are fixed per control kind;
    ''' ListboxControl and FilelistboxControl both use "LI", and TextboxControl uses "EB" for both
    ''' its editable and read-only variants.
    ''' </summary>
    Friend Class ButtonControl
        Public Shared BrlID_button As String = "CB"
        Public Shared SpID_button As String = "button"
    End Class
    Friend Class CheckboxControl
        Public Shared BrlID_checkbox As String = "CHK"
        Public Shared SpID_checkbox As String = "checkbox"
        ''' <summary>
        ''' Brl_checked and Brl_unchecked are both three characters wide, so swapping one for the
        ''' other keeps the length of the surrounding text.
        ''' </summary>
        Public Shared Brl_checked As String = "(c)"
        Public Shared Brl_unchecked As String = "( )"
        Public Shared Sp_checked As String = "checked"
        Public Shared Sp_unchecked As String = "not checked"
    End Class
    Friend Class TextboxControl
        Public Shared BrlID_textbox As String = "EB"
        Public Shared BrlID_textboxReadonly As String = "EB"
        Public Shared SpID_textbox As String = "textbox"
        Public Shared SpID_textboxReadonly As String = " "
        Public Shared Sp_deleted As String = "deleted"
        Public Shared Sp_EndOfField As String = "end of line"
        Public Shared Sp_BegOfField As String = "beginning of line"
        Public Shared Sp_emptyField As String = "blank line"
        Public Shared Sp_Current As String = "currently"
        Public Shared Sp_BrailleCodeWarning As String = "_BC_ is necessary"
    End Class

    ''' <summary>
    ''' Spoken feedback for editing actions, grouped as copy/cut/insert, position limits, blank
    ''' units, deletions and highlighting; _X_ in the last four entries is a literal token.
    ''' </summary>
    Public Class RichtextboxControl
        Public Shared Sp_BlockCopied As String = "Block copied into clipboard"
        Public Shared Sp_BlockInserted As String = "Block inserted"
        Public Shared Sp_BlockCut As String = "Block moved into clipboard"
        Public Shared Sp_BegOfLine As String = "beginning of line"
        Public Shared Sp_EndOfLine As String = "end of line"
        Public Shared Sp_BegOfFile As String = "beginning of file"
        Public Shared Sp_EndOfFile As String = "end of file"
        Public Shared Sp_BlankLine As String = "blank line"
        Public Shared Sp_BlankPage As String = "blank page"
        Public Shared Sp_BlankParagraph As String = "blank paragraph"
        Public Shared Sp_BlockDeleted As String = "Block deleted"
        Public Shared Sp_SentenceDeleted As String = "sentence deleted"
        Public Shared Sp_LineDeleted As String = "line deleted"
        Public Shared Sp_ParagraphDeleted As String = "paragraph deleted"
        Public Shared Sp_PageDeleted As String = "page deleted"
        Public Shared Sp_NothingDeleted As String = "nothing deleted"
        Public Shared Sp_BlockMarked As String = "Block highlighted"
        Public Shared Sp_CharMarked As String = "character highlighted"
        Public Shared Sp_WordMarked As String = "word highlighted"
        Public Shared Sp_SentenceMarked As String = "sentence highlighted"
        Public Shared Sp_LineMarked As String = "line highlighted"
        Public Shared Sp_ParagraphMarked As String = "paragraph highlighted"
        Public Shared Sp_PageMarked As String = "page highlighted"
        Public Shared Sp_DeletedNext As String = "deleted next"
        Public Shared Sp_Brailledots As String = "dots"
        Public Shared Sp_Marked As String = "highlighted"
        Public Shared Sp_PartiallyMarked As String = "partially highlighted"
        Public Shared Sp_NothingMarked As String = "nothing highlighted"
        Public Shared Sp_UnMarked As String = "highlight removed"
        Public Shared Sp_Text_X_Marked As String = "text _X_ highlighted"
        Public Shared Sp_Text_X_Unmarked As String = "highlighting of text _X_ removed"
        Public Shared Sp_FilestartToPosition_X_IsMarked As String = "beginning of file until position _X_ is marked"
        Public Shared Sp_Position_X_ToFileendIsMarked As String = "position _X_ until end of file is marked"
    End Class

    Friend Class ListboxControl
        Public Shared BrlID_listbox As String = "LI"
        Public Shared SpID_listbox As String = "list"
        ''' <summary>
        ''' Brl_ListEmpty and Sp_ListEmpty are the Brl and Sp variants of one message, a pairing the
        ''' other control classes follow as well.
        ''' </summary>
        Public Shared Brl_ListEmpty As String = "<empty>"
        Public Shared Sp_ListEmpty As String = "empty"
    End Class

    ''' <summary>
    ''' Besides list texts, this class holds file-size units and the status and question texts of
    ''' the FTP client, all loaded in the same init pass.
    ''' </summary>
    Friend Class FilelistboxControl
        Public Shared BrlID_filelist As String = "LI"
        Public Shared BrlID_file As String = ""
        Public Shared BrlID_folder As String = "+"
        Public Shared SpID_filelist As String = ""
        Public Shared SpID_file As String = "file"
        Public Shared SpID_folder As String = "folder"
        ''' <summary>
        ''' Comma-separated with four positions matching the four kinds in the name, the first one
        ''' empty: split on ',' it yields "", "z", "v", "v", and the Sp counterpart yields "",
        ''' "zip", "ftp", "dropbox".
        ''' </summary>
        Public Shared BrlElementType_LocalZipFtpDropbox As String = ",z,v,v"
        Public Shared SpElementType_LocalZipFtpDropbox As String = ",zip,ftp,dropbox"
        Public Shared Sp_NoFile As String = "no file"
        Public Shared Brl_NoFile As String = "<no file>"
        Public Shared Brl_NoFolder As String = "<no folder>"
        Public Shared Sp_marked As String = "is highlighted"
        Public Shared Sp_MarkingsCleared As String = "cleared highlighting"
        Public Shared Sp_DotInFilename As String = "dot"
        Public Shared H_LoadingFilelist As String = "loading _PERCENT_%"
        'Filesize Brl-formating
        Public Shared Brl_byte As String = "B"
        Public Shared Brl_Kilobyte As String = "KB"
        Public Shared Brl_Megabyte As String = "MB"
        Public Shared Brl_Gigabyte As String = "GB"
        'Filesize Sp-formating
        Public Shared Sp_byte As String = "byte"
        Public Shared Sp_Kilobyte As String = "kilobyte"
        Public Shared Sp_Megabyte As String = "megabyte"
        Public Shared Sp_Gigabyte As String = "gigabyte"
        Public Shared Msg_InvalidArchive As String = "Archiv is invalid!"

        'FTP-Client========================================================================================================
        Public Shared FTP_ServerNotFound As String = "Server did not respond. Connection failed."
        Public Shared FTP_LostConnection As String = "connection has been lost."
        Public Shared FTP_AuthenticationFailed As String = "Authentication failed! Check username and password!"
        Public Shared FTP_NoDataConn As String = "Data-connection could not be established."
        Public Shared FTP_Busy As String = "Server-connection is busy"
        Public Shared FTP_ConnectionError As String = "connection error"
        Public Shared FTP_CreateFolderFailed As String = "couldn't create folder on server"
        Public Shared FTP_FolderAlreadyExists As String = "folder already exists"
        Public Shared FTP_BadFolderName As String = "Create folder failed: invalid name"
        Public Shared FTP_CopyFileFailed As String = "couldn't copy file on server"
        Public Shared FTP_UploadFailed As String = "couldn't upload file to server"
        Public Shared FTP_DownloadFailed As String = "couldn't download file from server"
        Public Shared FTP_DeleteFailed As String = "couldn't delete file or folder on the server"
        Public Shared FTP_RenameFailed As String = "couldn't rename file or folder on the server"
        Public Shared FTP_InvalidDestination As String = "Invalid destination-directory."
        Public Shared FTP_NotEnoughSpace As String = "Upload failed! Not enough space! Refresh to see the current status."
        Public Shared FTP_UserAborted As String = "aborted"
        ''' <summary>
        ''' The finished and question texts share the _FILES_, _FOLDERS_ and _BYTES_ tokens, while
        ''' the progress texts pair _PERCENT_ with _FILE_ or _FOLDER_.
        ''' </summary>
        Public Shared FTP_UploadFinished As String = "upload finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_DownloadFinished As String = "download finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_CopyFinished As String = "copy finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_DeleteFinished As String = "delete finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_ConnectingToServer As String = "connecting to server..."
        Public Shared FTP_CountingFilesAndFolders As String = "counting files and folders..."
        Public Shared FTP_CreatingFolder As String = "creating _FOLDER_"
        Public Shared FTP_Renaming As String = "renaming..."
        Public Shared FTP_CreateLink As String = "creating a link..."
        Public Shared FTP_LinkCreated As String = "The new dropbox-link has been copied to the clipboard."
        Public Shared FTP_AskOverwrite As String = "File _FILE_ already exists. Overwrite?"
        Public Shared FTP_AskCompletionMode As String = "Overwrite incomplete files only (completion-mode)?"
        Public Shared FTP_AskUpload As String = "upload _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskDownload As String = "download _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskCopy As String = "copy _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskDelete As String = "delete _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_MsgUploadCreateFolder As String = "upload: creating folder _FOLDER_"
        Public Shared FTP_MsgDownloadCreateFolder As String = "download: creating folder _FOLDER_"
        Public Shared FTP_MsgCopyCreateFolder As String = "copy: creating folder _FOLDER_"
        Public Shared FTP_MsgUpload As String = "upload: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDownload As String = "download: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgCopy As String = "copy: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDeleteFile As String = "delete: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDeleteFolder As String = "delete: _PERCENT_% folder _FOLDER_"
        Public Shared FTP_MsgCheckingExisting As String = "checking existing files..."
    End Class

    ''' <summary>
    ''' Short Brl markers for unavailable items and submenus, each with a spoken Sp counterpart.
    ''' </summary>
    Friend Class MenuControl
        Public Shared BrlID_menu As String = "MI"
        Public Shared Brl_not_available As String = "(NV)"
        Public Shared Sp_not_available As String = "not available"
        Public Shared Brl_has_submenu As String = ">"
        Public Shared Sp_has_submenu As String = "has submenu"
        Public Shared Sp_Menu As String = "menu"
    End Class

    ''' <summary>
    ''' Holds key-name pieces in a B/QB set and an S/QS set, the braille key names, and the
    ''' Placeholders list. init loads the string fields through FormReader first and then calls
    ''' LoadPlaceholders to fill the list.
    ''' </summary>
    Friend Class Localization
        ''' <summary>
        ''' Nothing until LoadPlaceholders runs; each call replaces it with a new list rather than
        ''' appending.
        ''' </summary>
        Public Shared Placeholders As ArrayList
        'Brl Keycombinations & KeyDescriptions
        Public Shared B_Shortcut_AND As String = " and "
        Public Shared B_Shortcut_OR As String = " or "
        Public Shared B_NavisticUp As String = "Nav Up"
        Public Shared B_NavisticDown As String = "Nav Down"
        Public Shared B_NavisticLeft As String = "Nav Left"
        Public Shared B_NavisticRight As String = "Nav Right"
        Public Shared B_NavisticMiddle As String = "Nav Middle"

        ''' <summary>
        ''' The modifier entries end in "+" and can be placed directly before a key name, so
        ''' QB_Control followed by QB_Home reads "Ctrl+Home".
        ''' </summary>
        Public Shared QB_Shift As String = "Shift+"
        Public Shared QB_Alt As String = "Alt+"
        Public Shared QB_Control As String = "Ctrl+"
        Public Shared QB_AltGr As String = "AltGr+"
        Public Shared QB_Win As String = "Win+"
        Public Shared QB_Space As String = "Space"
        Public Shared QB_Back As String = "Back"
        Public Shared QB_Insert As String = "Insert"
        Public Shared QB_Delete As String = "Delete"
        Public Shared QB_Home As String = "Home"
        Public Shared QB_End As String = "End"
        Public Shared QB_Prior As String = "Prior"
        Public Shared QB_Next As String = "Next"
        Public Shared QB_Up As String = "Up"
        Public Shared QB_Down As String = "Down"
        Public Shared QB_Left As String = "Left"
        Public Shared QB_Right As String = "Right"
        Public Shared QB_Escape As String = "Escape"
        Public Shared QB_Return As String = "Return"

        'Speech Keycombinations & Keydescriptions
        Public Shared S_Shortcut_AND As String = " and "
        Public Shared S_Shortcut_OR As String = " or "
        Public Shared S_NavisticUp As String = "Nav Up"
        Public Shared S_NavisticDown As String = "Nav Down"
        Public Shared S_NavisticLeft As String = "Nav Left"
        Public Shared S_NavisticRight As String = "Nav Right"
        Public Shared S_NavisticMiddle As String = "Nav Middle"

        ''' <summary>
        ''' The spoken modifiers end in " with " in the same way, so QS_Control followed by QS_Home
        ''' reads "Control with Home".
        ''' </summary>
        Public Shared QS_Shift As String = "Shift with "
        Public Shared QS_Alt As String = "Alt with "
        Public Shared QS_Control As String = "Control with "
        Public Shared QS_AltGr As String = "AltGraphic with "
        Public Shared QS_Win As String = "Windowskey with "
        Public Shared QS_Space As String = "Space"
        Public Shared QS_Back As String = "Back"
        Public Shared QS_Insert As String = "Insert"
        Public Shared QS_Delete As String = "Delete"
        Public Shared QS_Home As String = "Home"
        Public Shared QS_End As String = "End"
        Public Shared QS_Prior As String = "Prior"
        Public Shared QS_Next As String = "Next"
        Public Shared QS_Up As String = "Up"
        Public Shared QS_Down As String = "Down"
        Public Shared QS_Left As String = "Left"
        Public Shared QS_Right As String = "Right"
        Public Shared QS_Escape As String = "Escape"
        Public Shared QS_Return As String = "Return"

        'Braille KeyNames
        Public Shared KeyName_anyThumbKey As String = "Thumb"
        Public Shared KeyName_rightThumbKey As String = "Right thumb"
        Public Shared KeyName_leftThumbKey As String = "Left thumb"

        'Braille KeyDescriptions
        Public Shared KeyDesc_dot As String = "dot "
        Public Shared KeyDesc_dots As String = "dots "

        ''' <summary>
        ''' Collects Placeholder_1, Placeholder_2 and so on from the Localization section in
        ''' ascending order. It stops at the first number whose lookup returns the "%default"
        ''' fallback, so the numbering must have no gaps: with Placeholder_1 to _3 followed by _5,
        ''' only three entries are loaded.
        ''' </summary>
        Friend Shared Sub LoadPlaceholders(ByVal XMLFilename As String)
            Dim x As Integer
            Dim placeholder As String
            Placeholders = New ArrayList
            ' The file is opened outside the Try, so an exception here propagates to init and
            ' leaves Placeholders as the new empty list.
            Dim ini As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(XMLFilename)
            x = 1
            Do
                Try
                    ' "%default" acts as a sentinel; a placeholder whose real value is exactly
                    ' "%default" would also end the list.
                    placeholder = ini.GetConfigInfoStr("Localization", "Placeholder_" & x.ToString, "%default")
                    If placeholder = "%default" Then
                        Exit Do
                    Else
                        Placeholders.Add(placeholder)
                    End If
                    x += 1
                Catch ex As Exception
                    ' Any exception during a lookup ends the loop quietly and keeps the
                    ' placeholders already added.
                    Exit Do
                End Try
            Loop
        End Sub


    End Class

#Region "Loading Strings"
    '=====================================================================================================================================

    Friend Shared Sub init()

        'loading Strings form the XML-file
        FormReader.LocalizeStrings_Shared(New General, XMLFilename, "", Nothing)
        ' Each text class gets its own FormReader call with the same file name and an empty third
        ' argument; a new text class is only included if it gets a line of its own here.
        FormReader.LocalizeStrings_Shared(New Buttons, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New DateTime, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New ButtonControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New CheckboxControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New TextboxControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New RichtextboxControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New ListboxControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New FilelistboxControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New MenuControl, XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New Localization, XMLFilename, "", Nothing)
        ' Runs after the Localization string fields have been handled and reads the same file;
        ' calling init again rebuilds the list from scratch.
        Localization.LoadPlaceholders(XMLFilename)
        'update properties
        LoadCultureInfo()
        ' Must stay after LoadCultureInfo: MyCultureInfo returns Config.CultureInfo, which
        ' LoadCultureInfo has just updated, so the date-time defaults are built from the
        ' overridden names and patterns.
        nt.DateTime.DateTimeSettings.initDefaultValues(MyCultureInfo)

    End Sub

#End Region

#Region "Localisation"
    '=====================================================================================================================================
    Private Shared Sub LoadCultureInfo()
        ' Pathes.Localize without an argument resolves to the device-language folder, so the
        ' culture file is looked up for the device language only.
        Dim langConfigfile As String = Pathes.Localize & "\CultureInfo.XML"

        Dim langTemp As clsXMLCfgFile
        ' dayNames(6) declares seven elements, indices 0 to 6, one per weekday starting with
        ' Sunday.
        Dim dayNames(6) As String
        Dim abbreviatedDayNames(6) As String
        ' monthNames(12) declares thirteen elements, because DateTimeFormatInfo month-name arrays
        ' carry a thirteenth entry and their setters expect that length.
        Dim monthNames(12) As String
        Dim abbreviatedMonthNames(12) As String

        ' If the file is missing, the whole override is skipped and Config.CultureInfo keeps its
        ' names and patterns; no other language folder is tried.
        If System.IO.File.Exists(langConfigfile) Then

            langTemp = New clsXMLCfgFile
            langTemp.OpenConfigInfo(langConfigfile)

            ' Every assignment below goes to the object returned by Config.CultureInfo, which is
            ' also what MyCultureInfo returns.
            With Config.CultureInfo

                '--------------------------------day names--------------------------------
                abbreviatedDayNames(0) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Sunday", .DateTimeFormat.AbbreviatedDayNames(0))
                ' Each lookup passes the culture's current entry as its third argument, serving as
                ' the fallback value. The local arrays are filled completely first and then
                ' assigned as a whole to the matching property.
                abbreviatedDayNames(1) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Monday", .DateTimeFormat.AbbreviatedDayNames(1))
                abbreviatedDayNames(2) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Tuesday", .DateTimeFormat.AbbreviatedDayNames(2))
                abbreviatedDayNames(3) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Wednesday", .DateTimeFormat.AbbreviatedDayNames(3))
                abbreviatedDayNames(4) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Thursday", .DateTimeFormat.AbbreviatedDayNames(4))
                abbreviatedDayNames(5) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Friday", .DateTimeFormat.AbbreviatedDayNames(5))
                abbreviatedDayNames(6) = langTemp.GetConfigInfoStr("AbbreviatedDayNames", "Saturday", .DateTimeFormat.AbbreviatedDayNames(6))
                .DateTimeFormat.AbbreviatedDayNames = abbreviatedDayNames

                dayNames(0) = langTemp.GetConfigInfoStr("DayNames", "Sunday", .DateTimeFormat.DayNames(0))
                dayNames(1) = langTemp.GetConfigInfoStr("DayNames", "Monday", .DateTimeFormat.DayNames(1))
                dayNames(2) = langTemp.GetConfigInfoStr("DayNames", "Tuesday", .DateTimeFormat.DayNames(2))
                dayNames(3) = langTemp.GetConfigInfoStr("DayNames", "Wednesday", .DateTimeFormat.DayNames(3))
                dayNames(4) = langTemp.GetConfigInfoStr("DayNames", "Thursday", .DateTimeFormat.DayNames(4))
                dayNames(5) = langTemp.GetConfigInfoStr("DayNames", "Friday", .DateTimeFormat.DayNames(5))
                dayNames(6) = langTemp.GetConfigInfoStr("DayNames", "Saturday", .DateTimeFormat.DayNames(6))
                .DateTimeFormat.DayNames = dayNames

                '--------------------------month names--------------------------------


                abbreviatedMonthNames(0) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "January", .DateTimeFormat.AbbreviatedMonthNames(0))
                abbreviatedMonthNames(1) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "February", .DateTimeFormat.AbbreviatedMonthNames(1))
                abbreviatedMonthNames(2) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "March", .DateTimeFormat.AbbreviatedMonthNames(2))
                abbreviatedMonthNames(3) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "April", .DateTimeFormat.AbbreviatedMonthNames(3))
                abbreviatedMonthNames(4) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "May", .DateTimeFormat.AbbreviatedMonthNames(4))
                abbreviatedMonthNames(5) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "June", .DateTimeFormat.AbbreviatedMonthNames(5))
                abbreviatedMonthNames(6) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "July", .DateTimeFormat.AbbreviatedMonthNames(6))
                abbreviatedMonthNames(7) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "August", .DateTimeFormat.AbbreviatedMonthNames(7))
                abbreviatedMonthNames(8) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "September", .DateTimeFormat.AbbreviatedMonthNames(8))
                abbreviatedMonthNames(9) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "October", .DateTimeFormat.AbbreviatedMonthNames(9))
                abbreviatedMonthNames(10) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "November", .DateTimeFormat.AbbreviatedMonthNames(10))
                abbreviatedMonthNames(11) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "December", .DateTimeFormat.AbbreviatedMonthNames(11))
                ' The thirteenth month is read under the key "Month13", falling back to the
                ' culture's own thirteenth entry.
                abbreviatedMonthNames(12) = langTemp.GetConfigInfoStr("AbbreviatedMonthNames", "Month13", .DateTimeFormat.AbbreviatedMonthNames(12))
                .DateTimeFormat.AbbreviatedMonthNames = abbreviatedMonthNames

                monthNames(0) = langTemp.GetConfigInfoStr("MonthNames", "January", .DateTimeFormat.MonthNames(0))
                monthNames(1) = langTemp.GetConfigInfoStr("MonthNames", "February", .DateTimeFormat.MonthNames(1))
                monthNames(2) = langTemp.GetConfigInfoStr("MonthNames", "March", .DateTimeFormat.MonthNames(2))
                monthNames(3) = langTemp.GetConfigInfoStr("MonthNames", "April", .DateTimeFormat.MonthNames(3))
                monthNames(4) = langTemp.GetConfigInfoStr("MonthNames", "May", .DateTimeFormat.MonthNames(4))
                monthNames(5) = langTemp.GetConfigInfoStr("MonthNames", "June", .DateTimeFormat.MonthNames(5))
                monthNames(6) = langTemp.GetConfigInfoStr("MonthNames", "July", .DateTimeFormat.MonthNames(6))
                monthNames(7) = langTemp.GetConfigInfoStr("MonthNames", "August", .DateTimeFormat.MonthNames(7))
                monthNames(8) = langTemp.GetConfigInfoStr("MonthNames", "September", .DateTimeFormat.MonthNames(8))
                monthNames(9) = langTemp.GetConfigInfoStr("MonthNames", "October", .DateTimeFormat.MonthNames(9))
                monthNames(10) = langTemp.GetConfigInfoStr("MonthNames", "November", .DateTimeFormat.MonthNames(10))
                monthNames(11) = langTemp.GetConfigInfoStr("MonthNames", "December", .DateTimeFormat.MonthNames(11))
                monthNames(12) = langTemp.GetConfigInfoStr("MonthNames", "Month13", .DateTimeFormat.MonthNames(12))
                .DateTimeFormat.MonthNames = monthNames


                '------------------------others-----------------
                .DateTimeFormat.ShortDatePattern = langTemp.GetConfigInfoStr("DateTimePatterns", "ShortDate", .DateTimeFormat.ShortDatePattern)
                ' Patterns and separators come from the DateTimePatterns section, each with the
                ' culture's current value as fallback, and are written straight to the property.
                .DateTimeFormat.LongDatePattern = langTemp.GetConfigInfoStr("DateTimePatterns", "LongDate", .DateTimeFormat.LongDatePattern)
                .DateTimeFormat.ShortTimePattern = langTemp.GetConfigInfoStr("DateTimePatterns", "ShortTime", .DateTimeFormat.ShortTimePattern)
                .DateTimeFormat.LongTimePattern = langTemp.GetConfigInfoStr("DateTimePatterns", "LongTime", .DateTimeFormat.LongTimePattern)
                .DateTimeFormat.DateSeparator = langTemp.GetConfigInfoStr("DateTimePatterns", "DateSeparator", .DateTimeFormat.DateSeparator)
                .DateTimeFormat.TimeSeparator = langTemp.GetConfigInfoStr("DateTimePatterns", "TimeSeparator", .DateTimeFormat.TimeSeparator)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns Config.CultureInfo, the same object LoadCultureInfo writes into, so it reflects any
    ''' overrides loaded by init.
    ''' </summary>
    Public Shared Function MyCultureInfo() As System.Globalization.CultureInfo
        MyCultureInfo = Config.CultureInfo
    End Function


#End Region

#Region "other helper functions"
    '=====================================================================================================================================
    Public Shared Function ConvertToArray(ByVal str As String, ByVal mincnt As Integer, ByVal defaultstr As String) As String()

        ' Splits on either ',' or ';' and keeps empty pieces, so "a,,b" gives three entries and an
        ' empty string gives one.
        Dim strArray() As String = str.Split(",;".ToCharArray)
        ' A list that is too short is replaced as a whole, not padded: with mincnt 3, "a;b" is
        ' dropped in favour of defaultstr split the same way, and the default's own length is not
        ' compared with mincnt.
        If strArray.Length < mincnt Then
            strArray = defaultstr.Split(",;".ToCharArray)
        End If
        Return strArray
    End Function


    ''' <summary>
    ''' Splits on ',' or ':', not on ';' as ConvertToArray does, and copies every piece, empty ones
    ''' included, into a new ArrayList.
    ''' </summary>
    Public Shared Function ConvertToWordList(ByVal WordString As String) As ArrayList
        Dim wordlist As New ArrayList
        For Each word As String In WordString.Split(",:".ToCharArray)
            wordlist.Add(word)
        Next
        Return wordlist
    End Function


    'Diese Functionswerden für das Aussprechen von Texten benötigt.
    ''' <summary>
    ''' Returns the word containing char position <paramref name="pos"/> of string <paramref name="s"/>.
    ''' The word switches at a variety of chars, including all other whitespace, 
    ''' the most common of the ASCII and Latin1 punctuation, the "half-space" 
    ''' special characters and Right single quotation mark (apostrophe).</summary>
    ''' <remarks>
    ''' It is intended to be used to display 
    ''' the current word to the user, and for other speaking purposes.
    ''' Several reasons:
    ''' 1.because words can't begin or end with other punctuation such as exclamation marks,
    '''   they won't usually be pronounced that way (complicates instant respeaking.)
    ''' 2.because punctuation is thus also skipped over in the spoken text it is safe to
    ''' speak several words quickly in sequence and also a long paragraph.
    ''' 3.in programming text, this also means that words like PHP_AddSlashes and 
    ''' PHP_AddSlash will not be confused for individual words (these shift with <c>ctrl+rightArrow</c>),
    ''' and on the other hand, that file paths like C:\dir1\..\file.name are split into words like those.</remarks>
    ''' <param name="s"></param>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    Friend Shared Function get_word(ByVal s As String, ByVal pos As Integer) As String
        ' Calls the four-argument get_word and discards start and length; word boundaries are
        ' those of is_word_break, character codes 4, 9 to 13 and 32.
        Dim start As Integer, len As Integer
        get_word = get_word(s, pos, start, len)
    End Function

    ''' <summary>
    ''' Returns the word before char position <paramref name="pos"/>, delimited by word-break chars only.
    ''' </summary>
    Friend Shared Function get_word_only(ByVal s As String, ByVal pos As Integer, ByRef start As Integer, ByRef len As Integer) As String
        ' Takes the word around position pos - 1, using word_break_chars: it searches backwards
        ' from pos - 1 for the last break character and forwards from the word start for the first
        ' one. Example: in "hello world", pos 8 gives start 6, len 5 and "world", and pos 6, right
        ' after the space, also gives "world"; between two break characters the result is empty.
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim tmp_result As String = ""

        ' The same character set as is_word_break, as an array for LastIndexOfAny and IndexOfAny;
        ' the two must be changed together.
        Dim chars As Char() = word_break_chars.ToCharArray()

        start = 0
        If s.Length = 0 Then
            'was geht ist
        Else
            'find beginning of i-th word
            i = pos - 1
            ' A pos of 0 or less means the word starts at the beginning of s.
            If i < 0 Then
                'at beginning of string
                start = 0
            Else
                'pos is now i-th position before beginning of word
                i = s.LastIndexOfAny(chars, i)
                If i < 0 Then
                    'found no word break -> don't move further
                    start = 0
                Else
                    ' start is placed just after the break found, so it can equal s.Length when s
                    ' ends in a break character; the check below then skips extraction.
                    start = i + 1
                End If
            End If

            If start < s.Length Then
                'find end of i-th word
                i = s.IndexOfAny(chars, start)
                If i < 0 Then
                    'word end not found -> don't move further
                    j = s.Length - 1
                Else
                    ' j is the last character before the break, inclusive; when the break sits at
                    ' start itself, j is start - 1 and Substring gets length 0.
                    j = i - 1
                End If

                If j >= 0 Then 'etwas blödes ist passiert
                    tmp_result = s.Substring(start, j - start + 1)
                End If
            End If
        End If

        len = j - start + 1
        get_word_only = tmp_result
    End Function


    ''' <summary>
    ''' Walks backwards from pos to the start of the word, then forwards to its end, and then also
    ''' takes in the run of break characters after it. Example with "hello world": pos 7 gives start
    ''' 6, len 5 and "world"; pos 2 gives start 0, len 6 and "hello " with the space; pos 5, on the
    ''' space itself, also gives "hello ".
    ''' </summary>
    Friend Shared Function get_word(ByVal s As String, ByVal pos As Integer, ByRef start As Integer, ByRef len As Integer) As String
        If s.Length = 0 Then
            start = 0
            len = 0
            Return ""
        End If
        ' A pos past the end is clamped to the last character, so pos 11 in "hello world" is
        ' treated as pos 10 and returns "world".
        If pos >= s.Length Then pos = s.Length - 1

        Dim p As Integer = pos
        ' If pos sits on break characters, it first steps back over them to the previous word. At
        ' index 0 the loop stops even on a break, so "  ab" with pos 0 returns just the two
        ' spaces.
        While is_word_break(s.Chars(p)) AndAlso p > 0
            p -= 1
        End While
        ' Then step back while the preceding character belongs to the same word, leaving p on the
        ' word's first character.
        While p > 0 AndAlso Not is_word_break(s.Chars(p - 1))
            p -= 1
        End While
        start = p
        p = pos
        ' The forward scan stops on the first break character or on the last character of s; p
        ' rests on that break character, which is therefore part of the result.
        While Not is_word_break(s.Chars(p)) AndAlso s.Length > p + 1
            p += 1
        End While
        ' Then take in any further break characters directly after it, so the whole gap up to the
        ' next word belongs to the result.
        While p + 1 < s.Length AndAlso is_word_break(s.Chars(p + 1))
            p += 1
        End While
        ' len counts from start through p inclusive; both are returned through ByRef so callers
        ' can locate the word in s.
        len = p - start + 1
        Dim result As String = s.Substring(start, len)
        Return result
    End Function

    ''' <summary>
    ''' Finds an integer starting at <paramref name="p"/> within a string <paramref name="s"/>.
    ''' Returns the found integer, and modifies <paramref name="p"/> so that <paramref name="s"/>[<paramref name="p"/>] is the first
    ''' character after the read integer.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="p"></param>
    ''' <returns></returns>
    Public Shared Function read_int(ByRef s As String, ByRef p As Integer) As Integer
        ' Only '0' to '9' count, and IndexOf yields the digit value directly. A sign or any other
        ' character ends reading at once: "-5" returns 0 with p unchanged, and "12ab" with p 0
        ' returns 12 with p 2.
        Dim digits As String = "0123456789"
        Dim i As Integer, result As Integer = 0
        Try
            While p < s.Length
                i = digits.IndexOf(s.Chars(p))
                If i < 0 Then
                    Exit While
                Else
                    ' More than ten digits can exceed Integer.MaxValue; the overflow exception is
                    ' caught below and 0 is returned, while p stays on the digit that caused it.
                    result = 10 * result + i
                    p += 1
                End If
            End While
        Catch ex As Exception
            result = 0
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads from the start of s and discards the end position; s is passed ByRef but not changed.
    ''' </summary>
    Public Shared Function read_int(ByRef s As String) As Integer
        Dim p As Integer = 0
        read_int = read_int(s, p)
    End Function

    ''' <summary>
    ''' Determines the letter of the shortcut name. If no shortcutname is given the function returns
    ''' an empty string.
    ''' </summary>
    Public Shared Function get_shortcut_char(ByVal name As String) As String
        ' Only the first '&' counts, and the character after it is returned lower-cased as a
        ' one-character string: "&Save" gives "s", "Save&" gives "" because nothing follows it,
        ' and "A&&B" gives "&".
        Dim p As Integer = name.IndexOf("&"c)
        If p >= 0 AndAlso name.Length > p + 1 Then
            Return name(p + 1).ToString.ToLower
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Built fresh on every call from character codes 4, 9 to 13 and 32; get_word_only splits with
    ''' this set.
    ''' </summary>
    Public Shared Function word_break_chars() As String
        Dim chars As String = ChrW(4) & ChrW(9) & ChrW(10) & ChrW(11) & ChrW(12) & ChrW(13) & ChrW(32)
        Return chars
    End Function

    ''' <summary>
    ''' Must accept exactly the codes in word_break_chars, since get_word uses this test and
    ''' get_word_only uses that string; a code added to only one of them makes the two word
    ''' functions disagree.
    ''' </summary>
    Public Shared Function is_word_break(ByVal c As Char) As Boolean
        Select Case AscW(c)
            Case 4, 9 To 13, 32
                Return True
            Case Else
                Return False
        End Select
    End Function

#End Region

End Class
