' Gives the program one set of rich-edit calls that works two ways: when SameProcess is True each
' method calls straight into the native RichEdCt library, and otherwise it packs its arguments
' into an IPComm message for the separate RichEdSrv process the constructor started. The choice is
' made once in the constructor, and every method checks that one flag. A message carries one text
' and integers, so Boolean arguments become 0 or 1 and window handles become Int32. Results that
' are not the send's return value (the selection range, the selected text and sentence-end
' queries) arrive through the IPC event handlers, which fill private fields that the calling
' method reads after its send returns.
Imports Pronto.Applications.RichEd
Imports System.Runtime.InteropServices
Imports Pronto.BrailleCoding.BrailleCodeObject
Imports Microsoft.WindowsCE.Forms

'siehe cls File: RichEdClientInterop

Friend Class clsRichEdIPC
    ''' <summary>
    ''' SetWindowPos from the Windows CE core library; only BringToFront uses it, and only for an
    ''' editor window that lives in this process.
    ''' </summary>
    Private Declare Function _SetWindowPos Lib "CoreDLL.DLL" Alias "SetWindowPos" (ByVal hREdit As IntPtr, ByVal InsertAfter As Int32, ByVal x As Int32, ByVal y As Int32, ByVal cx As Int32, ByVal cy As Int32, ByVal uflags As Int32) As Int32
    ''' <summary>
    ''' Native exports of RichEdCt used when SameProcess is True; each public wrapper below has the
    ''' same name without the leading underscore and hands its arguments on unchanged.
    ''' </summary>
    Private Declare Function _createRichWindow Lib "RichEdCt.DLL" Alias "createRichWindow" (ByVal hParent As IntPtr, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As IntPtr
    Private Declare Function _destroyRichWindow Lib "RichEdCt.DLL" Alias "destroyRichWindow" (ByVal hREdit As IntPtr) As Integer
    Private Declare Function _setsel Lib "RichEdCt" Alias "setsel" (ByVal hREdit As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer) As Integer
    Private Declare Function _getsel Lib "RichEdCt" Alias "getsel" (ByVal hREdit As IntPtr, ByRef p1 As Integer, ByRef p2 As Integer) As Integer
    Private Declare Function _get_text_length Lib "RichEdCt" Alias "get_text_length" (ByVal hREdit As IntPtr) As Integer
    Private Declare Function _clear_sel_text Lib "RichEdCt" Alias "clear_sel_text" (ByVal hREdit As IntPtr) As Integer
    Private Declare Function _cut_sel_text Lib "RichEdCt" Alias "cut_sel_text" (ByVal hREdit As IntPtr) As Integer
    Private Declare Function _copy_sel_text Lib "RichEdCt" Alias "copy_sel_text" (ByVal hREdit As IntPtr) As Integer
    Private Declare Function _paste Lib "RichEdCt" Alias "paste" (ByVal hREdit As IntPtr) As Integer
    ' Strings go as wide char* (as the device's control took them): a ByRef String is an AnsiBStr and a ByVal one is copied back, which Mono cannot do.
    Private Declare Sub _replace_sel_text Lib "RichEdCt" Alias "replace_sel_text" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal text As String)
    Private Declare Function _find Lib "RichEdCt" Alias "find" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal text As String, ByVal first As Integer, ByVal last As Integer, ByVal backwards As Boolean, ByVal case_sensitive As Boolean, ByVal whole_words As Boolean) As Int32
    Private Declare Function _save_file Lib "RichEdCt" Alias "save_file" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal fname As String, ByVal RTF As Boolean, ByVal selection As Boolean) As Integer
    Private Declare Function _save_file_ex Lib "RichEdCt" Alias "save_file_ex" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal fname As String, ByVal rtf_params As Integer, ByVal selection As Boolean) As Integer
    Private Declare Function _read_file Lib "RichEdCt" Alias "read_file" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal fname As String, ByVal RTF As Boolean, ByVal insert As Boolean) As Integer
    Private Declare Function _read_file_ex Lib "RichEdCt" Alias "read_file_ex" (ByVal hREdit As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal fname As String, ByVal rtf_params As Integer, ByVal insert As Boolean) As Integer
    Private Declare Function _set_limit_text Lib "RichEdCt" Alias "set_limit_text" (ByVal hREdit As IntPtr, ByVal limit As Integer) As Integer
    ''' <summary>
    ''' Bound to the export set_charformat_ex; the CFMT and SCF_AREA enum values go to native code
    ''' as their integer values.
    ''' </summary>
    Private Declare Function _set_cfmt_ex Lib "RichEdCt" Alias "set_charformat_ex" (ByVal hREdit As IntPtr, ByVal effects As CFMT, ByVal mask As CFMT, ByVal size As Integer, ByVal offset As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal font As String, ByVal area As SCF_AREA) As Integer

    Private Declare Function _find_word_start Lib "RichEdCt" Alias "find_word_start" (ByVal hREdit As IntPtr, ByVal pos As Integer, ByVal left As Boolean, ByVal stop_at_changes As Boolean) As Integer
    ''' <summary>
    ''' comp_func is handed to native code as a callback that receives a word and answers whether it
    ''' ends a sentence; MyIsSentenceEnd is the default.
    ''' </summary>
    Private Declare Function _find_sentence_start Lib "RichEdCt" Alias "find_sentence_start" (ByVal hREdit As IntPtr, ByVal pos As Integer, ByVal left As Boolean, ByVal comp_func As fnIsSentenceEnd) As Integer
    'FÜR GET_SEL_TEXT:
	Private Declare Function _getseltext_b Lib "RichEdCt" Alias "getseltext_b" (ByVal hREdit As IntPtr) As IntPtr
	''' <summary>
	''' get_sel_text calls FlushBuffer right after reading the buffer that getseltext_b points to.
	''' </summary>
	Private Declare Sub _FlushBuffer Lib "RichEdCt" Alias "FlushBuffer" ()
	Private Declare Function _init Lib "RichEdCt" Alias "init" () As Boolean
    Private Declare Sub _terminate Lib "RichEdCt" Alias "terminate" ()
	Private Declare Function _get_instance_cnt Lib "RichEdCT" Alias "get_instance_cnt" () As Integer

    'FÜR DBMETHODS:
    Private Declare Function _linelength Lib "RichEdCt" Alias "linelength" (ByVal hREdit As IntPtr, ByVal Pos As Integer) As Integer
    Private Declare Function _firstcharinline Lib "RichEdCt" Alias "firstcharinline" (ByVal hREdit As IntPtr, ByVal line As Integer) As Integer
    Private Declare Function _linefromchar Lib "RichEdCt" Alias "linefromchar" (ByVal hREdit As IntPtr, ByVal pos As Integer) As Integer


	'FÜR STARTPROCESS:
	Private Declare Function CreateProcess Lib "coredll" Alias "CreateProcess" _
			   (ByRef ImageName As String, _
				ByRef CommandLine As String, _
				ByVal psa As Integer, _
				ByVal tsa As Integer, _
				ByVal InheritHandles As Integer, _
				ByVal CreateFlags As Integer, _
				ByVal Environement As Integer, _
				ByVal CurrDir As Integer, _
				ByRef StartInfo As Integer, _
				ByRef ProcessInformation As PROCESS_INFORMATION) As Integer
	''' <summary>
	''' Releases the process and thread handles that CreateProcess returns in PROCESS_INFORMATION.
	''' </summary>
	Private Declare Function CloseHandle Lib "coredll" Alias "CloseHandle" (ByVal Handle As IntPtr) As Integer

	''' <summary>
	''' Filled by CreateProcess; the field order, two handles then two ids, follows the Win32
	''' PROCESS_INFORMATION layout.
	''' </summary>
	Private Structure PROCESS_INFORMATION
		Public ProcessHandle As IntPtr
		Public ThreadHandle As IntPtr
		Public ProcessId As Integer
		Public ThreadId As Integer
	End Structure


	''' <summary>
	''' Sentence-end test for FindSentenceStart text messages; find_sentence_start sets it before
	''' each remote request and IPC_GotTextMsg invokes it.
	''' </summary>
	Private IsSentenceEnd As fnIsSentenceEnd
    ''' <summary>
    ''' Created with IntPtr.Zero; its Hwnd goes to RichEdSrv on the command line, and its GotMsg and
    ''' GotTextMsg events deliver the server's replies.
    ''' </summary>
    Private WithEvents IPC As IPComm

    ''' <summary>
    ''' True sends every call straight into RichEdCt in this process; the constructor sets it to
    ''' False only on the branch that launches RichEdSrv, and it cannot change afterwards.
    ''' </summary>
    Public ReadOnly SameProcess As Boolean = True
    ''' <summary>
    ''' Reply slots filled by the IPC event handlers: GetSelText_String by a GetSelText text
    ''' message, and GetSel_P1 and GetSel_P2 by a GetSel message's WParam and LParam.
    ''' </summary>
    Private GetSelText_String As String = ""
    Private GetSel_P1 As Integer
    Private GetSel_P2 As Integer

    ''' <summary>
    ''' RichEdSrv.exe is looked for in the program's local folder.
    ''' </summary>
    Private RichEdSrvExe As String = Strings.Pathes.Local & "\RichEdSrv.exe"

    Sub New()
        IPC = New IPComm(IntPtr.Zero)

        ' When no partner answers and the server executable exists, the server is launched and
        ' this instance switches to message mode; if the file is missing or anything throws, the
        ' exception is swallowed and SameProcess stays True.
        If IPC.PartnerIsAlive() = False Then    'wurde RichEdSrv noch nicht gestartet??
            Try
                If IO.File.Exists(RichEdSrvExe) Then
                    ' The IPComm window handle, as decimal text, is the server's whole command
                    ' line.
                    StartProcess(RichEdSrvExe, IPC.Hwnd.ToString)   'RichEdSrv starten..
                    SameProcess = False
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Raises an in-process editor window to the topmost z-order; in message mode it does nothing.
    ''' </summary>
    Sub BringToFront(ByVal hREdit As IntPtr)
        If SameProcess Then
            Const HWND_TOPMOST As Integer = -1

            Const SWP_NOSIZE As Integer = &H1
            Const SWP_NOMOVE As Integer = &H2

            ' SWP_NOSIZE Or SWP_NOMOVE makes SetWindowPos ignore the 50, 50, 200, 200 geometry, so
            ' only the z-order changes.
            _SetWindowPos(hREdit, HWND_TOPMOST, 50, 50, 200, 200, SWP_NOSIZE Or SWP_NOMOVE)
        End If
    End Sub

    Function CreateRichWindow(ByVal hParent As IntPtr, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As IntPtr
        If SameProcess Then
            Return _createRichWindow(hParent, left, top, width, height)
        Else
            ' The geometry fills the second to fifth integer slots; the handle slot is 0 because
            ' no editor window exists yet.
            Dim w As Integer = IPC.SendTextMsg(enMsgID.CreateRichWindow, "", 0, left, top, width, height, 0)
            ' The Integer result is turned back into an IntPtr here; later calls send that handle
            ' again through ToInt32.
            Dim p As IntPtr = New IntPtr(w)
            Return p
        End If
    End Function
    Function DestroyRichWindow(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _destroyRichWindow(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.DestroyRichWindow, hREdit.ToInt32, 0)
        End If
    End Function
    Function Setsel(ByVal hREdit As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer) As Integer
        If SameProcess Then
            Return _setsel(hREdit, p1, p2)
        Else
            Return IPC.SendTextMsg(enMsgID.SetSel, "", hREdit.ToInt32, p1, p2, 0, 0, 0)
        End If
    End Function
    ''' <summary>
    ''' Returns the selection through p1 and p2. In message mode the positions are not the send's
    ''' result: they are copied from GetSel_P1 and GetSel_P2, which IPC_GotMsg fills when a GetSel
    ''' message comes back, so if none arrives p1 and p2 keep the previous call's values.
    ''' </summary>
    Function Getsel(ByVal hREdit As IntPtr, ByRef p1 As Integer, ByRef p2 As Integer) As Integer
        If SameProcess Then
            Return _getsel(hREdit, p1, p2)
        Else
            Dim result As Integer = 0
            result = IPC.SendMsg(enMsgID.GetSel, hREdit.ToInt32, 0)
            p1 = GetSel_P1
            p2 = GetSel_P2
            Return result
        End If
    End Function
    Function get_text_length(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _get_text_length(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.GetTextLength, hREdit.ToInt32, 0)
        End If
    End Function
    Function clear_sel_text(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _clear_sel_text(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.ClearSelText, hREdit.ToInt32, 0)
        End If
    End Function
    Function cut_sel_text(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _cut_sel_text(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.CutSelText, hREdit.ToInt32, 0)
        End If
    End Function
    Function copy_sel_text(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _copy_sel_text(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.CopySelText, hREdit.ToInt32, 0)
        End If
    End Function
    Function paste(ByVal hREdit As IntPtr) As Integer
        If SameProcess Then
            Return _paste(hREdit)
        Else
            Return IPC.SendMsg(enMsgID.Paste, hREdit.ToInt32, 0)
        End If
    End Function
    ''' <summary>
    ''' The text goes as a wide-character string to the native call and as the message text in
    ''' message mode; no result comes back either way.
    ''' </summary>
    Sub replace_sel_text(ByVal hREdit As IntPtr, ByVal text As String)
        If SameProcess Then
            _replace_sel_text(hREdit, text)
        Else
            IPC.SendTextMsg(enMsgID.ReplaceSelText, text, hREdit.ToInt32, 0, 0, 0, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' In message mode the three flags fill the last three value slots as 0 or 1, e.g. a backwards,
    ''' case-sensitive search that ignores whole words sends 1, 1, 0 after first and last.
    ''' </summary>
    Function find(ByVal hREdit As IntPtr, ByVal text As String, ByVal first As Integer, ByVal last As Integer, ByVal backwards As Boolean, ByVal case_sensitive As Boolean, ByVal whole_words As Boolean) As Integer
        If SameProcess Then
            Return _find(hREdit, text, first, last, backwards, case_sensitive, whole_words)
        Else
            Dim _backwards As Integer = 0
            Dim _case_sensitive As Integer = 0
            Dim _whole_words As Integer = 0
            If backwards Then _backwards = 1
			If case_sensitive Then _case_sensitive = 1
			If whole_words Then _whole_words = 1
			Return IPC.SendTextMsg(enMsgID.Find, text, hREdit.ToInt32, first, last, _backwards, _case_sensitive, _whole_words)
		End If
    End Function
    ''' <summary>
    ''' In message mode fname is the message text and RTF and selection follow the handle as 0 or 1,
    ''' e.g. RTF True with selection False sends 1, 0.
    ''' </summary>
    Function save_file(ByVal hREdit As IntPtr, ByVal fname As String, ByVal RTF As Boolean, ByVal selection As Boolean) As Integer
        If SameProcess Then
            Return _save_file(hREdit, fname, RTF, selection)
        Else
            Dim _rtf As Integer = 0
            Dim _selection As Integer = 0
            If RTF Then _rtf = 1
            If selection Then _selection = 1
            Return IPC.SendTextMsg(enMsgID.SaveFile, fname, hREdit.ToInt32, _rtf, _selection, 0, 0, 0)
        End If
    End Function
    ''' <summary>
    ''' The _ex variants hand rtf_params on as a plain integer in place of the single RTF flag; only
    ''' selection needs turning into 0 or 1.
    ''' </summary>
    Function save_file_ex(ByVal hREdit As IntPtr, ByVal fname As String, ByVal rtf_params As Integer, ByVal selection As Boolean) As Integer
        If SameProcess Then
            Return _save_file_ex(hREdit, fname, rtf_params, selection)
        Else
            Dim _selection As Integer = 0
            If selection Then _selection = 1
            Return IPC.SendTextMsg(enMsgID.SaveFileEx, fname, hREdit.ToInt32, rtf_params, _selection, 0, 0, 0)
        End If
    End Function

    ''' <summary>
    ''' Packed like save_file, with insert taking the slot that selection uses there.
    ''' </summary>
    Function read_file(ByVal hREdit As IntPtr, ByVal fname As String, ByVal RTF As Boolean, ByVal insert As Boolean) As Integer
        If SameProcess Then
            Return _read_file(hREdit, fname, RTF, insert)
        Else
            Dim result As Integer
            Dim _rtf As Integer = 0
            Dim _insert As Integer = 0
            If RTF Then _rtf = 1
            If insert Then _insert = 1
            result = IPC.SendTextMsg(enMsgID.ReadFile, fname, hREdit.ToInt32, _rtf, _insert, 0, 0, 0)
            Return result
        End If
    End Function
    Function read_file_ex(ByVal hREdit As IntPtr, ByVal fname As String, ByVal rtf_params As Integer, ByVal insert As Boolean) As Integer
        If SameProcess Then
            Return _read_file_ex(hREdit, fname, rtf_params, insert)
        Else
            Dim _insert As Integer = 0
            If insert Then _insert = 1
            Return IPC.SendTextMsg(enMsgID.ReadFileEx, fname, hREdit.ToInt32, rtf_params, _insert, 0, 0, 0)
        End If
    End Function
    ''' <summary>
    ''' The plain SendMsg form carries the handle and one more integer, which is enough for the
    ''' limit.
    ''' </summary>
    Function set_limit_text(ByVal hREdit As IntPtr, ByVal limit As Integer) As Integer
        If SameProcess Then
            Return _set_limit_text(hREdit, limit)
        Else
            Return IPC.SendMsg(enMsgID.SetLimitText, hREdit.ToInt32, limit)
        End If
    End Function
    ''' <summary>
    ''' left and stop_at_changes follow pos as 0 or 1, e.g. pos 12 searching left without stopping
    ''' at changes sends 12, 1, 0.
    ''' </summary>
    Function find_word_start(ByVal hREdit As IntPtr, ByVal pos As Integer, ByVal left As Boolean, ByVal stop_at_changes As Boolean) As Integer
        If SameProcess Then
            Return _find_word_start(hREdit, pos, left, stop_at_changes)
        Else
            Dim _left As Integer = 0
            Dim _stop_at_changes As Integer = 0
            If left Then _left = 1
            If stop_at_changes Then _stop_at_changes = 1
            Return IPC.SendTextMsg(enMsgID.FindWordStart, "", hREdit.ToInt32, pos, _left, _stop_at_changes, 0, 0)
        End If
    End Function
    ''' <summary>
    ''' A Nothing test is replaced by MyIsSentenceEnd, so both the native call and the remote path
    ''' always get a test.
    ''' </summary>
    Function find_sentence_start(ByVal hREdit As IntPtr, ByVal pos As Integer, ByVal left As Boolean, ByVal IsSentenceEndFunction As Pronto.BrailleCoding.BrailleCodeObject.fnIsSentenceEnd) As Integer
        If IsSentenceEndFunction Is Nothing Then IsSentenceEndFunction = AddressOf MyIsSentenceEnd

        If SameProcess Then
            Return _find_sentence_start(hREdit, pos, left, IsSentenceEndFunction)
        Else
            ' Stored before sending so that IPC_GotTextMsg can answer the FindSentenceStart text
            ' messages that arrive with a word by invoking this delegate on it.
            IsSentenceEnd = IsSentenceEndFunction
            Dim _IsSentenceEnd As Integer = 0
            ' Value slot four tells the server whether a test is available; after the substitution
            ' above it is set whenever this line runs.
            If IsSentenceEnd IsNot Nothing Then _IsSentenceEnd = 1
            Dim _left As Integer = 0
            If left Then _left = 1
            Return IPC.SendTextMsg(enMsgID.FindSentenceStart, "", hREdit.ToInt32, pos, _left, _IsSentenceEnd, 0, 0)
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when the word, ignoring trailing whitespace, ends a sentence and 0 otherwise; the
    ''' Integer form matches the ByRef result that IPC_GotTextMsg fills.
    ''' </summary>
    Function MyIsSentenceEnd(ByVal word As String) As Integer
        Dim io() As Char = ".!?".ToCharArray
        ' Closing and opening quote marks that may stand after the final punctuation mark.
        Dim l() As Char = ("'"")»«’" & ChrW(&H201D) & "′″‹›„" & ChrW(&H201C)).ToCharArray

        Dim _word As String = word.TrimEnd

        Dim lPos As Integer
        Dim ioPos As Integer
        If _word = "" Then Return 0

        ioPos = _word.LastIndexOfAny(io)
        lPos = _word.LastIndexOfAny(l)

        ' Two shapes pass: the last character is . ! or ?, as in "Ende." (ioPos 4, length 5), or a
        ' quote mark is last with punctuation just before it, as in "gesagt!»" (ioPos 6, lPos 7,
        ' length 8); "3.5" fits neither (ioPos 1, length 3) and returns 0.
        If (ioPos >= 0) And (ioPos = _word.Length - 1) Then
        ElseIf (lPos >= 0) And (lPos = _word.Length - 1) And (ioPos = _word.Length - 2) Then
        Else
            Return 0
        End If
        ' The exclamation mark in "Pronto!" is not taken as a sentence end: it is removed and the
        ' word tested again, so "Pronto!" becomes "Pronto" and returns 0, while "Pronto!." becomes
        ' "Pronto." and returns 1; each pass shortens the word, so the recursion ends.
        If _word.IndexOf("Pronto!") >= 0 Then
            _word = _word.Replace("Pronto!", "Pronto")
            Return MyIsSentenceEnd(_word)
        End If
        Return 1
    End Function

	''' <summary>
	''' In-process, getseltext_b returns a pointer to UTF-16 characters and exactly length
	''' characters are copied from it, so length must not exceed what that buffer holds.
	''' </summary>
	Function get_sel_text(ByVal hREdit As IntPtr, ByVal length As Integer) As String
        If SameProcess Then
            Dim result As String = ""
            Dim pPointer As IntPtr
            Try
                pPointer = _getseltext_b(hREdit)
                If pPointer.ToInt32 <> 0 Then
                    result = Marshal.PtrToStringUni(pPointer, length)
					' Embedded NUL characters become spaces so the returned string holds no
					' terminators inside it.
					result = result.Replace(ChrW(0), " "c)
				End If
				' The native buffer is flushed after reading, also when the pointer was zero; an
				' exception in either step yields an empty string.
				_FlushBuffer()
            Catch ex As Exception
                result = ""
			End Try
			' Turns a Nothing result into an empty string, so callers always get a String.
			If result = vbNullString Then result = ""
			Return result
        Else
            ' Cleared before sending so that, if no GetSelText text message comes back, the caller
            ' gets an empty string and not the previous selection's text.
            GetSelText_String = ""
            IPC.SendMsg(enMsgID.GetSelText, hREdit.ToInt32, length)
            Return GetSelText_String
        End If
    End Function
    Sub init()
        If SameProcess Then
            ' The Boolean from the native init is not used.
            Dim initialized As Boolean = _init()
        Else
            IPC.SendMsg(enMsgID.Init, 0, 0)
        End If
    End Sub
    Sub terminate()
        If SameProcess Then
            _terminate()
        Else
            IPC.SendMsg(enMsgID.Terminate, 0, 0)
        End If
    End Sub
    Function get_instance_cnt() As Integer
        If SameProcess Then
            Return _get_instance_cnt()
        Else
            Return IPC.SendMsg(enMsgID.GetInstanceCount, 0, 0)
        End If
    End Function

    'FÜR DBMETHODS:
    Function linelength(ByVal hREdit As IntPtr, ByVal Pos As Integer) As Integer
        ' Each line helper maps directly: the position or line number goes as the message's second
        ' integer.
        If SameProcess Then
            Return _linelength(hREdit, Pos)
        Else
            Return IPC.SendMsg(enMsgID.LineLength, hREdit.ToInt32, Pos)
        End If
    End Function
    Function firstcharinline(ByVal hREdit As IntPtr, ByVal line As Integer) As Integer
        If SameProcess Then
            Return _firstcharinline(hREdit, line)
        Else
            Return IPC.SendMsg(enMsgID.FirstCharInLine, hREdit.ToInt32, line)
        End If
    End Function
    Function linefromchar(ByVal hREdit As IntPtr, ByVal pos As Integer) As Integer
        If SameProcess Then
            Return _linefromchar(hREdit, pos)
        Else
            Return IPC.SendMsg(enMsgID.LineFromChar, hREdit.ToInt32, pos)
        End If
    End Function

    ''' <summary>
    ''' Free memory is only reported in message mode; in-process the method returns 0.
    ''' </summary>
    Function GetFreeRamKB() As Integer
		If SameProcess Then
			Return 0
        Else
            Return IPC.SendMsg(enMsgID.GetFreeRamKB, 0, 0)
        End If
    End Function

#Region "NEU 07"
    Function Set_CFMT(ByVal hREdit As IntPtr, ByVal Effects As CFMT, ByVal Mask As CFMT, ByVal Size As Integer, ByVal Offset As Integer, ByVal Font As String, ByVal area As SCF_AREA) As Integer

        If SameProcess Then
            Return _set_cfmt_ex(hREdit, Effects, Mask, Size, Offset, Font, area)
        Else
            ' Font goes as the message text, and the handle plus the integer values of Effects,
            ' Mask, Size, Offset and area fill all six value slots.
            Return IPC.SendTextMsg(enMsgID.SetCharFormat, Font, hREdit.ToInt32, CInt(Effects), CInt(Mask), Size, Offset, CInt(area))
        End If
    End Function

#End Region


    ''' <summary>
    ''' Handles plain messages from the server; only a GetSel reply is used, storing WParam and
    ''' LParam for Getsel to read.
    ''' </summary>
    Private Sub IPC_GotMsg(ByVal MsgID As Short, ByRef msg As Message) Handles IPC.GotMsg
        Select Case MsgID
            Case enMsgID.GetSel
                GetSel_P1 = msg.WParam.ToInt32
                GetSel_P2 = msg.LParam.ToInt32
        End Select
    End Sub
    ''' <summary>
    ''' Handles text messages from the server: a GetSelText message carries the selected text, and a
    ''' FindSentenceStart message carries a word to test, with the answer going back through the
    ''' ByRef result, 0 when no test is set.
    ''' </summary>
    Private Sub IPC_GotTextMsg(ByVal MsgID As Short, ByVal Text As String, ByVal Value1 As Integer, ByVal Value2 As Integer, ByVal Value3 As Integer, ByVal Value4 As Integer, ByVal Value5 As Integer, ByVal Value6 As Integer, ByRef result As Integer) Handles IPC.GotTextMsg
        Select Case MsgID
            Case enMsgID.GetSelText
                GetSelText_String = Text
            Case enMsgID.FindSentenceStart
                If IsSentenceEnd Is Nothing Then result = 0 Else result = IsSentenceEnd.Invoke(Text)
        End Select
    End Sub

    ''' <summary>
    ''' Starts ImageName with CommandLine and returns True when CreateProcess reports success; it
    ''' does not wait for the new process.
    ''' </summary>
    Private Shared Function StartProcess(ByVal ImageName As String, ByVal CommandLine As String) As Boolean
        'EDIT: 31.1.05: Mit "CreateProcess"
        Dim RetVal As Integer
        Dim ProcessHandle As IntPtr
        Dim ThreadHandle As IntPtr

        Dim PInfo As PROCESS_INFORMATION
        If System.IO.File.Exists(ImageName) = True Then
            ' Only the image name, command line and PROCESS_INFORMATION carry data; every other
            ' argument is 0.
            RetVal = CreateProcess(ImageName, CommandLine, 0, 0, 0, 0, 0, 0, 0, PInfo)
            If RetVal <> 0 Then
                'wenn hier es auf WM5-Geräten einen Fehler gibt, dann löscht das interne CS alle Tasks auf WM5-Machinen
                'siehe: http://www.opennetcf.org/forums/336/ShowPost.aspx   Beitrag über mir
                ProcessHandle = PInfo.ProcessHandle
                ThreadHandle = PInfo.ThreadHandle

                ' Both handles are closed at once because nothing here waits on or controls the
                ' process, and open handles would otherwise stay allocated.
                CloseHandle(ProcessHandle)
                CloseHandle(ThreadHandle)
            End If

        Else
            ' A missing file counts as failure without calling CreateProcess.
            RetVal = 0
        End If

        Return RetVal <> 0
    End Function
End Class
