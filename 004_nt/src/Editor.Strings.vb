Imports nt.XMLforms

Partial Public Class Editor
    Inherits System.Windows.Forms.Form
#Region "Sprachressourcen"

    ''' <summary>
    ''' Defaults that MyNew passes to FormReader.LocalizeStrings together with Editor.xml.
    ''' </summary>
    Friend Class Editor_Strings


        Public DefaultFilename As String = "Document"
        ''' <summary>
        ''' The extension is given without a leading dot.
        ''' </summary>
        Public DefaultExtension As String = "rtf"

        ''' <summary>
        ''' Ends with a backslash, because createDefaultFile joins it directly with DefaultFilename.
        ''' </summary>
        Public DefaultFilePath As String = "\Flashdisk\EDIT\"
        ''' <summary>
        ''' Unlike DefaultFilePath, this path has no leading backslash, but it also ends with one.
        ''' </summary>
        Public DefaultBackupPath As String = "Temp\EDIT\"
        Public SpFileNotFound As String = "file not found"
        Public SpCantOpenDocFile As String = "Cannot open this file. It may be encrypted."
        ''' <summary>
        ''' Tokens such as _FILE_, _PERCENT_, _POSITION_ and _PATH_ are replaced with
        ''' String.Replace. They must stay unchanged in translations, or the value is left out of
        ''' the message.
        ''' </summary>
        Public SpCantExtractTextOf_FILE_ As String = "Cannot extract text of _FILE_"
        Public FileSaved As String = "file saved"
        Public FileSaveError As String = "file could not be saved"
        Public ReplaceFinished As String = "finished replace"
        Public FileContracted As String = "file contracted"
        Public FileDecontracted As String = "file decontracted"
        Public SpTypeContracted As String = "type contracted"
        Public SpTypeUncontracted As String = "type uncontracted"
        Public SpReadContracted As String = "read contracted"
        Public SpReadUncontracted As String = "read uncontracted"
        Public SpFileUnprotected As String = "text unprotected"
        Public SpFileProtected As String = "text protected"
        Public Sp_FileIsReadonly As String = "File is read only!"

        ''' <summary>
        ''' _PERCENT_ receives the whole-number percentage computed in DoShowPosition.
        ''' </summary>
        Public MBSpCurpos As String = "_PERCENT_ percent, position _POSITION_"
        ''' <summary>
        ''' This is the braille form of MBSpCurpos and keeps the same _PERCENT_ and _POSITION_
        ''' tokens in a shorter text.
        ''' </summary>
        Public MBBrlCurpos As String = "_PERCENT_%, _POSITION_ position"
        ''' <summary>
        ''' The BRF position texts use _PAGE_, _LINE_ and _COLUMN_ instead of percent and position.
        ''' The speech form is written as sentences, and the braille form is shorter.
        ''' </summary>
        Public MBBRFSpCurpos As String = "Page _PAGE_. Line _LINE_. Column _COLUMN_."
        Public MBBRFBrlCurpos As String = "Page: _PAGE_ Line: _LINE_ Column: _COLUMN_"
        ''' <summary>
        ''' These texts are questions, each written between question marks.
        ''' </summary>
        Public MBSaveBeforeClose As String = "?save before close?"
        Public MBDeleteSentence As String = "?delete sentence?"
        Public MBDeleteLine As String = "?delete line?"
        Public MBDeleteParagraph As String = "?delete paragraph?"
        Public MBDeletePage As String = "?delete page?"
        Public MBDeleteBlock As String = "?delete block?"
        Public MBContractFile As String = "?contract file?"
        Public MBDecontractFile As String = "?decontract file?"

        Public MBOverwriteFile As String = "?overwrite existing file?"
        Public FileAlreadyExists As String = "file already exists"
        Public FileCreated As String = "file created"
        Public FileCreateError As String = "Could not create file"

        Public SearchAgainError As String = "invalid searchdata"
        Public Sp_NoValidMarkers As String = "no valid highlight"
        Public Sp_NotFound As String = "not found"
        Public Sp_MarkersCleared As String = "cleared highlight"
        Public Sp_BookmarkSet As String = "bookmark set"
        Public Sp_NoValidBookmark As String = "no bookmark set"
        ''' <summary>
        ''' This text uses the same _FILE_ token as SpCantExtractTextOf_FILE_, and the token must
        ''' likewise stay unchanged in translations.
        ''' </summary>
        Public Msg_FILE_closed As String = "_FILE_ closed!"

        ''' <summary>
        ''' These file type names are display texts. Like every field here, they are defaults that
        ''' LocalizeStrings can replace.
        ''' </summary>
        Public FileTypeRTF As String = "RTF (Rich text format)"
        Public FileTypeATXT As String = "Ansi Text (TXT)"
        Public FileTypeUTXT As String = "Unicode Text (TXT)"
        Public FileTypeUTF16BE As String = "Unicode Big Endian Text (TXT)"
        Public FileTypeUTF8 As String = "UTF8 Text (TXT)"
        Public FileTypeBRF As String = "BRF (Braille file)"
        Public FileTypeBRU As String = "BRU (Unicode-Braille file)"
        Public FileTypeDoc As String = "Doc (Microsoft Word 97-2003)"
        Public FileTypeDocx As String = "Docx (Microsoft Word)"
        Public FileTypePPT As String = "PPT (Microsoft Powerpoint 97-2003)"
        Public FileTypePPTX As String = "PPTX (Microsoft Powerpoint)"
        Public FileTypePPS As String = "PPS (Microsoft Powerpoint Show 97-2003)"
        Public FileTypePPSX As String = "PPSX (Microsoft Powerpoint Show)"

        ''' <summary>
        ''' Comma-separated extensions without dots.
        ''' </summary>
        Public BRF_Extensions As String = "brf,brl"
        Public OpeningWaitMsg As String = "Opening. Please wait"

        ''' <summary>
        ''' Shown when the current type is read-only and the save goes through Save As instead.
        ''' </summary>
        Public MustSaveAsOtherType As String = "Cannot save to this file type."

        ''' <summary>
        ''' There is one message for each of the three input modes: insert, overwrite and append.
        ''' </summary>
        Public Msg_InputMode_Insert As String = "Input mode 'insert' activated"
        Public Msg_InputMode_Overwrite As String = "Input mode 'overwrite' activated"
        Public Msg_InputMode_Append As String = "Input mode 'append' activated"

        ''' <summary>
        ''' _PATH_ receives EditorSettings.FilePath_SuspendBackup.
        ''' </summary>
        Public MBSleepWithoutSaving As String = "Editor: couldn't save to temporary file on path _PATH_. Sleep?"

        Public SpFileNeedsPassword As String = "Please enter password."
        ''' <summary>
        ''' This is the label text for the notes of PPTX documents.
        ''' </summary>
        Public PPTX_Notes As String = "Notes:"

    End Class

#End Region

End Class
