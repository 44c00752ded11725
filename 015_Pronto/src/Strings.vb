
' Keeps the program's user-facing text and folder names as shared fields grouped into nested
' classes, with English defaults written inline, plus a few path helpers. The nested text classes
' use plain public shared String fields rather than constants, so Strings.init in the other part
' of this partial class can hand an instance of each to FormReader.LocalizeStrings_Shared together
' with XMLFilename. Localization.LoadPlaceholders is also called from there. Many texts hold
' underscore-wrapped tokens such as _X_, _FILES_ or _PERCENT_, which stay literal here. Pathes is
' read-only, is not part of that pass, and its helpers split and classify path strings.
Partial Public Class Strings
    ''' <summary>
    ''' A bare file name with no folder. init passes it for every nested class, and LoadPlaceholders
    ''' receives it. Being a Const without a modifier, it is private to Strings but reachable from
    ''' both parts of the partial class.
    ''' </summary>
    Const XMLFilename As String = "Strings.xml"

    ''' <summary>
    ''' Folder roots are device-style absolute paths with a leading backslash and no drive letter.
    ''' The derived ones are built by concatenating onto Local when Pathes is first initialized, so
    ''' Braille is "\Pronto\Braille". Local must stay declared above the fields that use it, because
    ''' shared initializers run in textual order and a field read before its initializer still holds
    ''' Nothing, which concatenates as empty text.
    ''' </summary>
    Public Class Pathes
        Public Shared ReadOnly Local As String = "\Pronto"
        ''' <summary>
        ''' Read once from ProntoLib.Utilities.UserDirectory when Pathes is first touched; later
        ''' changes to that value are not seen here.
        ''' </summary>
        Public Shared ReadOnly User As String = ProntoLib.Utilities.UserDirectory
        Public Shared ReadOnly Flashdisk As String = "\Flashdisk"
        Public Shared ReadOnly StorageCard As String = "\Storage Card"
        Public Shared ReadOnly Harddisk As String = "\Hard Disk"
        Public Shared ReadOnly DiskOnChip As String = "\DiskOnChip"
        Public Shared ReadOnly Stick As String = "\Stick"
        Friend Shared ReadOnly Speech As String = Local & "\Speech"
        ''' <summary>
        ''' Kept separately so the braille subfolder name can be appended to a root other than
        ''' Local; Braille below is this name joined to Local.
        ''' </summary>
        Friend Shared ReadOnly Braille_relative As String = "\Braille"
        Friend Shared ReadOnly Braille As String = Local & Braille_relative
        Public Shared ReadOnly Beep As String = Local & "\Beep"
        Public Shared ReadOnly Help As String = Local & "\Help"
        Public Shared ReadOnly Grade2 As String = Local & "\Grade2"
        Public Shared ReadOnly Temp As String = "\Temp"
        ''' <summary>
        ''' A bare file name rather than a folder, unlike the fields around it.
        ''' </summary>
        Public Shared ReadOnly XMLHelpFile As String = "HelpPronto.xml"
        Friend Shared ReadOnly KeySim As String = Local & "\KeySim"

        ''' <summary>
        ''' Reads Config.DefaultWPDevice on each call, so it reflects the current setting rather
        ''' than a value captured at start-up.
        ''' </summary>
        Public Shared Function DefaultWordProcessorDevice() As String
            Dim s As String
            s = Config.DefaultWPDevice
            Return s
        End Function

        ''' <summary>
        ''' Any negative language, including the default -1, is replaced by Config.DeviceLanguage,
        ''' and the number is appended as decimal text. For example, language 7 with LocalizeFolder
        ''' set to "Lang" gives "\Pronto\Lang\7". LoadCultureInfo calls this with -1 to locate
        ''' CultureInfo.XML.
        ''' </summary>
        Public Shared Function Localize(Optional ByVal language As Integer = -1) As String
            If language < 0 Then language = Config.DeviceLanguage
            Return Local & "\" & Config.LocalizeFolder & "\" & language.ToString
        End Function

        ''' <summary>
        ''' No fallback here: the number is appended as is, so 3 gives "\Pronto\Speech\Parser\3" and
        ''' -1 gives "\Pronto\Speech\Parser\-1".
        ''' </summary>
        Public Shared Function SpeechParser(ByVal language As Integer) As String
            Return Speech & "\Parser\" & language.ToString
        End Function

        ' returns the filename (without path)
        Public Shared Function filename(ByVal fullname As String) As String
            Try
                Return System.IO.Path.GetFileName(fullname)
            Catch
                Return ""
            End Try
        End Function

        ' returns the parent path of the given file
        Public Shared Function parent_path(ByVal fullname As String) As String
            ' A result of "\" is cleared, so "\foo.txt" yields "" while "\Pronto\a.txt" and
            ' "\Pronto\" both yield "\Pronto".
            Dim parentpath As String
            ' The ?. passes a Nothing result from GetDirectoryName, as for a root path, straight
            ' through instead of failing on Replace.
            parentpath = System.IO.Path.GetDirectoryName(fullname)?.Replace("/"c, "\"c) ' Mono (MONO_IOMAP) answers with "/"
            If parentpath = "\" Then parentpath = ""
            Return parentpath
        End Function

        ''' <summary>
        ''' Strips the extension and its dot only when get_ext recognises one: "\a\b.txt" becomes
        ''' "\a\b", while "notes.backup" and ".profile" come back unchanged because get_ext returns
        ''' "" for them.
        ''' </summary>
        Public Shared Function remove_ext(ByVal fname As String) As String
            Dim ext As String
            ext = get_ext(fname)
            If ext = "" Then Return fname
            ' The extra 1 removes the dot; ext was cut from the end of the name, so fname is
            ' always long enough.
            Return fname.Substring(0, fname.Length - ext.Length - 1)
        End Function

        ' returns the extension of the filename
        Public Shared Function get_ext(ByVal fname As String) As String
            Dim ext As String
            Dim basename As String
            Dim pos As Integer

            basename = filename(fname)
            pos = basename.LastIndexOf("."c)
            ' pos <= 0 rejects names with no dot and names whose only dot is the first character,
            ' like ".profile". A trailing dot as in "a." gives pos + 1 equal to Length, so
            ' Substring returns "" and so does the function.
            If pos <= 0 OrElse pos + 1 > basename.Length Then Return ""
            ext = basename.Substring(pos + 1)
            ' Only extensions of at most four characters count, and they keep their original case:
            ' "x.HTML" gives "HTML", "x.backup" gives "".
            If ext.Length <= 4 Then
                Return ext
            Else
                Return ""
            End If
        End Function

        ' returns true, if the path points to a removable storage-medium
        ' (StorageCard, Stick, Hard Disk)
        ' in addition StorageMediumPath will be set to the root-path of the storage medium
        Public Shared Function IsRemovableStorageMedium( _
            ByVal path As String, _
            Optional ByRef StorageMediumPath As String = Nothing _
        ) As Boolean
            ' Compares case-insensitively against StorageCard, Stick and Harddisk in that order,
            ' returning on the first match. A prefix counts only if the path ends there, continues
            ' with a backslash, or has one digit followed by the end or a backslash. So "\stick\a"
            ' and "\Storage Card2\x" match, while "\Sticks" and "\Stick12" do not.
            ' StorageMediumPath is written only when the caller passed a non-Nothing string, so
            ' initialise it, e.g. to "", first. Flashdisk and DiskOnChip never match.
            Dim path_lower As String
            Dim names() As String
            Dim name As String
            Dim c As Char
            ReDim names(2)
            names(0) = StorageCard.ToLower
            names(1) = Stick.ToLower
            names(2) = Harddisk.ToLower
            path_lower = path.ToLower
            For Each name In names
                If path_lower.StartsWith(name) Then
                    If path_lower.Length = name.Length OrElse _
                        path_lower.Chars(name.Length) = "\"c Then
                        If Not StorageMediumPath Is Nothing Then StorageMediumPath = path.Substring(0, name.Length)
                        Return True
                    End If
                    ' Reached only when the path is longer than the prefix, since an equal length
                    ' already returned above, so this index is in range.
                    c = path_lower.Chars(name.Length)
                    If Char.IsDigit(c) Then
                        If path_lower.Length = name.Length + 1 OrElse _
                            path_lower.Chars(name.Length + 1) = "\"c Then
                            ' name.Length + 1 includes the digit, so "\Storage Card2\x" yields
                            ' "\Storage Card2", cut from the original path with its casing kept.
                            If Not StorageMediumPath Is Nothing Then StorageMediumPath = path.Substring(0, name.Length + 1)
                            Return True
                        End If
                    End If
                End If
            Next
            Return False
        End Function
    End Class


    ''' <summary>
    ''' Plain assignable shared fields; the English text here is what they hold before init runs.
    ''' </summary>
    Public Class General
        ''' <summary>
        ''' Culture name that LoadCultureInfo passes to the CultureInfo constructor. An unknown name
        ''' is logged and the current culture is used instead.
        ''' </summary>
        Public Shared CultureInfo As String = "en-US"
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
        ''' Tokens such as _X_ here, and _MIN_, _MAX_ and _MEDIUM_ below, are kept as literal text;
        ''' nothing in this class fills them in.
        ''' </summary>
        Public Shared Msg_AvailableMemory As String = "available memory _X_ kilobyte"
        Public Shared Msg_ValueOutOfValidRange_MIN_to_MAX_ As String = _
            "Invalid value. Input a value from _MIN_ to _MAX_!"
        Public Shared Msg_InvalidInput As String = "Invalid input!"
        Public Shared Msg_Storage_MEDIUM_NotAvailable As String = _
            "Storagemedium _MEDIUM_ is not available"

        Public Shared Sp_Messagebox As String = "Messagebox"
        Public Shared Sp_Accelerator As String = "accelerator"
        ''' <summary>
        ''' Empty by default, so nothing is added around an accelerator unless a value is assigned.
        ''' </summary>
        Public Shared Brl_AccelPrefix As String = ""
        Public Shared Brl_AccelPostfix As String = ""

        ''' <summary>
        ''' A String rather than a Char, so an assigned value may be longer than one character.
        ''' </summary>
        Public Shared PasswordCharacter As String = "*"

        Public Shared BrailleCodeName_ComputerBraille As String = "Computer Braille"

    End Class

    Public Class Buttons
        Public Shared OK As String = "OK"
        Public Shared Cancel As String = "Cancel"
        Public Shared Save As String = "save"
        Public Shared Yes As String = "yes"
        Public Shared No As String = "no"
        Public Shared YesAll As String = "yes all"
    End Class

    ''' <summary>
    ''' Inside Strings, an unqualified DateTime means this nested class rather than System.DateTime,
    ''' so other date types must be named with a qualifier.
    ''' </summary>
    Public Class DateTime
        ''' <summary>
        ''' These values are underscore tokens, not .NET date or time format strings.
        ''' </summary>
        Public Shared time_H_M_S_sp As String = "_TIMESHORT_"
        Public Shared time_H_M_S_brl As String = "_TIMELONG_"
        Public Shared date_WEEKDAY_D_M_Y_sp As String = "_DATELONG_"
        Public Shared date_WEEKDAY_D_M_Y_brl As String = "_WEEKDAY_ _DATESHORT_"
        ''' <summary>
        ''' The _D_, _H_, _M_ and _S_ tokens mark the units; the shorter variants below leave out
        ''' the leading units.
        ''' </summary>
        Public Shared timespan_D_H_M_S_sp As String = "_D_ days _H_ hours, _M_ minutes and _S_ seconds"
        Public Shared timespan_H_M_S_sp As String = "_H_ hours _M_ minutes and _S_ seconds"
        Public Shared timespan_M_S_sp As String = "_M_ minutes and _S_ seconds"
        Public Shared Msg_InvalidDatePattern As String = "Invalid date-pattern. Use 'd' or 'dd' for the day-of-month, 'M' ... 'MMMM' for the month and 'y' ... 'yyyy' for the year."
        Public Shared Msg_InvalidTimePattern As String = "Invalid time-pattern. Use 'h' or 'hh' for hours on a 12-hour-clock, 'H' or 'HH' for a 24-hour-clock, 'm' or 'mm' for the minutes and optional 's' or 's' for the seconds."
        Public Shared Msg_CouldntSetDateTime As String = "Date and time couldn't be set!"
    End Class


    ''' <summary>
    ''' Has no fields, yet init still passes an instance of it to LocalizeStrings_Shared.
    ''' </summary>
    Friend Class ButtonControl
    End Class

    ' properties used by checkbox
    Friend Class CheckboxControl
        ''' <summary>
        ''' The Brl_ and Sp_ fields pair a short symbol with a wording of the same state, e.g. "(c)"
        ''' and "checked".
        ''' </summary>
        Public Shared Brl_checked As String = "(c)"
        Public Shared Brl_unchecked As String = "( )"
        Public Shared Sp_checked As String = "checked"
        Public Shared Sp_unchecked As String = "not checked"
    End Class


    Friend Class TextboxControl
        Public Shared Sp_deleted As String = "deleted"
        Public Shared Sp_EndOfField As String = "end of line"
        Public Shared Sp_BegOfField As String = "beginning of line"
        Public Shared Sp_emptyField As String = "blank line"
        ''' <summary>
        ''' _BC_ stays a literal token in this text.
        ''' </summary>
        Public Shared Sp_BrailleCodeWarning As String = "_BC_ is necessary"
    End Class


    ''' <summary>
    ''' Public, unlike most of the other control classes, so it is visible outside the assembly.
    ''' </summary>
    Public Class RichtextboxControl
        Public Shared Sp_BlockCopied As String = "Block copied into clipboard"
        Public Shared Sp_BlockAppended As String = "Block appended to clipboard"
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
        Public Shared Brl_ListEmpty As String = "<empty>"
        Public Shared Sp_ListEmpty As String = "empty"
    End Class


    Friend Class FilelistboxControl
        ''' <summary>
        ''' Both lists have four comma-separated entries with the first one empty. ConvertToArray in
        ''' Strings_init splits ",z,v,v" into "", "z", "v", "v", so the braille and spoken forms
        ''' line up by index.
        ''' </summary>
        Public Shared BrlElementType_LocalZipFtpDropbox As String = ",z,v,v"
        Public Shared SpElementType_LocalZipFtpDropbox As String = ",zip,ftp,dropbox"
        Public Shared Sp_NoFile As String = "no file"
        Public Shared Brl_NoFile As String = "<no file>"
        Public Shared Sp_NoFolder As String = "no folder"
        Public Shared Brl_NoFolder As String = "<no folder>"
        Public Shared Sp_marked As String = "is highlighted"
        Public Shared Sp_MarkingsCleared As String = "cleared highlighting"
        Public Shared Sp_DotInFilename As String = "dot"
        ''' <summary>
        ''' _PERCENT_ stays a literal token here.
        ''' </summary>
        Public Shared H_LoadingFilelist As String = "loading _PERCENT_%"
        Public Shared Brl_byte As String = "B"
        Public Shared Brl_Kilobyte As String = "KB"
        Public Shared Brl_Megabyte As String = "MB"
        Public Shared Brl_Gigabyte As String = "GB"
        Public Shared Sp_byte As String = "byte"
        Public Shared Sp_Kilobyte As String = "kilobyte"
        Public Shared Sp_Megabyte As String = "megabyte"
        Public Shared Sp_Gigabyte As String = "gigabyte"

        Public Shared Msg_InvalidArchive As String = "Archiv is invalid!"

        ' FTP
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
        Public Shared FTP_NotEnoughSpace As String = _
            "Upload failed! Not enough space! Refresh to see the current status."

        Public Shared FTP_UserAborted As String = "aborted"

        ''' <summary>
        ''' The Finished texts share the _FILES_, _FOLDERS_ and _BYTES_ tokens with the FTP_Ask
        ''' texts below, so the same three counts fit both.
        ''' </summary>
        Public Shared FTP_UploadFinished As String = _
            "upload finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_DownloadFinished As String = _
            "download finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_CopyFinished As String = _
            "copy finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_DeleteFinished As String = _
            "delete finished: _FILES_ files and _FOLDERS_ folders(_BYTES_ bytes)"
        Public Shared FTP_ConnectingToServer As String = "connecting to server..."
        Public Shared FTP_CountingFilesAndFolders As String = "counting files and folders..."
        Public Shared FTP_CreatingFolder As String = "creating _FOLDER_"
        Public Shared FTP_Renaming As String = "renaming..."
        Public Shared FTP_CreateLink As String = "creating a link..."
        Public Shared FTP_LinkCreated As String = "The new dropbox-link has been copied to the clipboard."
        'FTP Confirmation
        Public Shared FTP_AskOverwrite As String = "File _FILE_ already exists. Overwrite?"
        Public Shared FTP_AskCompletionMode As String = "Overwrite incomplete files only (completion-mode)?"
        Public Shared FTP_AskUpload As String = "upload _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskDownload As String = "download _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskCopy As String = "copy _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        Public Shared FTP_AskDelete As String = "delete _FILES_ files and _FOLDERS_ folders (_BYTES_ bytes)?"
        'FTP Progress
        Public Shared FTP_MsgUploadCreateFolder As String = "upload: creating folder _FOLDER_"
        Public Shared FTP_MsgDownloadCreateFolder As String = "download: creating folder _FOLDER_"
        Public Shared FTP_MsgCopyCreateFolder As String = "copy: creating folder _FOLDER_"
        ''' <summary>
        ''' Progress texts combine _PERCENT_ with either _FILE_ or _FOLDER_.
        ''' </summary>
        Public Shared FTP_MsgUpload As String = "upload: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDownload As String = "download: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgCopy As String = "copy: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDeleteFile As String = "delete: _PERCENT_% file _FILE_"
        Public Shared FTP_MsgDeleteFolder As String = "delete: _PERCENT_% folder _FOLDER_"
        Public Shared FTP_MsgCheckingExisting As String = "checking existing files..."

    End Class


    Friend Class MenuControl
        ''' <summary>
        ''' Brl_ and Sp_ pairs again give a short symbol and a wording of the same menu state.
        ''' </summary>
        Public Shared Brl_not_available As String = "(NV)"
        Public Shared Sp_not_available As String = "not available"
        Public Shared Brl_has_submenu As String = ">"
        Public Shared Sp_has_submenu As String = "has submenu"

        Public Shared Sp_Menu As String = "menu"
    End Class


    ''' <summary>
    ''' Holds key-name text in two parallel sets with matching suffixes, B_/QB_ and S_/QS_, plus the
    ''' Placeholders list.
    ''' </summary>
    Friend Class Localization
        ''' <summary>
        ''' Nothing until LoadPlaceholders runs; each run replaces it with a fresh list rather than
        ''' adding to the old one.
        ''' </summary>
        Public Shared Placeholders As ArrayList

        Public Shared B_Shortcut_AND As String = " and "
        Public Shared B_Shortcut_OR As String = " or "
        Public Shared B_NavisticUp As String = "Nav Up"
        Public Shared B_NavisticDown As String = "Nav Down"
        Public Shared B_NavisticLeft As String = "Nav Left"
        Public Shared B_NavisticRight As String = "Nav Right"
        Public Shared B_NavisticMiddle As String = "Nav Middle"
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
        Public Shared S_Shortcut_AND As String = " and "
        Public Shared S_Shortcut_OR As String = " or "
        Public Shared S_NavisticUp As String = "Nav Up"
        Public Shared S_NavisticDown As String = "Nav Down"
        Public Shared S_NavisticLeft As String = "Nav Left"
        Public Shared S_NavisticRight As String = "Nav Right"
        Public Shared S_NavisticMiddle As String = "Nav Middle"
        ''' <summary>
        ''' QS_ modifier texts end with "with " where the QB_ ones end with "+", so a key name can
        ''' be appended directly to either.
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

        Public Shared KeyName_anyThumbKey As String = "Thumb"
        Public Shared KeyName_rightThumbKey As String = "Right thumb"
        Public Shared KeyName_leftThumbKey As String = "Left thumb"

        Public Shared KeyDesc_dot As String = "dot "
        Public Shared KeyDesc_dots As String = "dots "


        ''' <summary>
        ''' Reads Placeholder_1, Placeholder_2 and so on from the "Localization" section until one
        ''' returns the "%default" fallback or any exception occurs; entries read before that are
        ''' kept. Numbering must have no gaps: if Placeholder_3 is absent, Placeholder_4 and later
        ''' are never read. A stored value that is literally "%default" also ends the list.
        ''' </summary>
        Friend Shared Sub LoadPlaceholders(ByVal XMLFilename As String)
            Dim cfgfile As clsXMLCfgFile
            Dim i As Integer
            Dim v As String

            ' The new list is assigned before loading. If GetLocalizeXmlFile below throws,
            ' Placeholders is left empty rather than Nothing, and because that call is outside the
            ' Try, the exception reaches the caller.
            Placeholders = New ArrayList
            cfgfile = clsXMLCfgFile.GetLocalizeXmlFile(XMLFilename)
            i = 1
            Do
                Try
                    v = cfgfile.GetConfigInfoStr("Localization", _
                        "Placeholder_" & i.ToString, "%default")
                    If v = "%default" Then Exit Do
                    Placeholders.Add(v)
                    i += 1
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
        End Sub

    End Class

End Class
