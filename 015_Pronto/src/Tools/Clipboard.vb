' Moves text between the program and the system clipboard through the native clipboard functions
' of CoreDLL.DLL. SetBraille stores braille either as plain Unicode text (print context) or as a
' registered "Unicode Braille" format whose data holds the translator name, the braille code name
' and the cells. When the translator can decontract, the print text is also stored as Unicode text
' next to it. GetBraille reverses this: it prefers the registered format, splits off the two name
' fields and may swap the caller's translator, and otherwise reads Unicode text and contracts it
' in braille context. SetData and GetDataIntern do the memory work, so they are the place to
' change how data is encoded.
Imports System.Runtime.InteropServices
Imports Pronto.BrailleCoding

Namespace Tools

    Public Class Clipboard

#Region "Clipboard API declaration"
        Private Declare Function OpenClipboard Lib "CoreDLL.DLL" (ByVal hWnd As IntPtr) As Integer
        Private Declare Function EmptyClipboard Lib "CoreDLL.DLL" () As Integer
        Private Declare Function CloseClipboard Lib "CoreDLL.DLL" () As Integer
        Private Declare Function CountClipboardFormats Lib "CoreDLL.DLL" () As Integer
        Private Declare Function SetClipboardData Lib "CoreDLL.DLL" (ByVal iFormat As Integer, ByVal hMem As Integer) As Integer
        Private Declare Function RegisterClipboardFormat Lib "CoreDLL.DLL" (ByVal strFormatName As String) As Integer
        Private Declare Function IsClipboardFormatAvailable Lib "CoreDLL.DLL" (ByVal iFormat As Integer) As Integer
        Private Declare Function EnumClipboardFormats Lib "CoreDLL.DLL" (ByVal iFormat As Integer) As Integer
        Private Declare Function GetClipboardData Lib "CoreDLL.DLL" (ByVal iFormat As Integer) As IntPtr
        Private Declare Function GetClipboardDataAlloc Lib "CoreDLL.DLL" (ByVal iFormat As Integer) As Integer
        Private Declare Function GetClipboardOwner Lib "CoreDLL.DLL" () As Integer
        Private Declare Function LocalAlloc Lib "CoreDLL.DLL" (ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
        Private Declare Function LocalSize Lib "CoreDLL.DLL" (ByVal hMem As IntPtr) As Integer
        Private Const LMEM_FIXED As Integer = &H0
        Private Const LMEM_ZEROINIT As Integer = &H40
        Private Const LPTR As Integer = (LMEM_FIXED Or LMEM_ZEROINIT)
#End Region

        ''' <summary>
        ''' Registered format id, shared by all callers; it stays 0 until SetBraille registers it,
        ''' so GetBraille falls back to Unicode text until a SetBraille call in this process has
        ''' run.
        ''' </summary>
        Shared brailleFormat As Integer = 0

        Enum ClipboardFormats
            CF_VOID = 0
            CF_TEXT = 1
            CF_BITMAP = 2
            CF_SYLK = 4
            CF_DIF = 5
            CF_TIFF = 6
            CF_OEMTEXT = 7
            CF_DIB = 8
            CF_PALETTE = 9
            CF_PENDATA = 10
            CF_RIFF = 11
            CF_WAVE = 12
            CF_UNICODETEXT = 13
            CF_RTF1 = &HCC02
            CF_RTF2 = &HCC03
        End Enum

        ''' <summary>
        ''' Returns the SetClipboardData result of the last write made, or 0 when neither write ran,
        ''' as when decontraction is unavailable and registration failed.
        ''' </summary>
        Public Shared Function SetBraille(ByVal brlString As String, ByVal brlTranslator As BrailleCodeObject) As Integer
            If brlTranslator.Context = enContext.print Then
                Return SetData(ClipboardFormats.CF_UNICODETEXT, brlString)
            End If
            ' Registration is retried on each call while it keeps returning 0.
            If brailleFormat = 0 Then
                brailleFormat = RegisterClipboardFormat("Unicode Braille")
            End If
            Dim PrintString As String
            Dim brailleString As String
            ' Establish Ascii print string
            Dim bStatus As Integer
            ' Written first with emptying the clipboard, so the braille format added below sits
            ' next to it. Without decontraction only the braille format is written, and that write
            ' empties the clipboard.
            If brlTranslator.CanDecontract Then
                PrintString = brlTranslator.Decontract(brlString).content
                bStatus = SetData(ClipboardFormats.CF_UNICODETEXT, PrintString)
            End If
            ' establish braille cell string:
            ' translator name, braille code name and braille string, separated by carriage returns
            If brailleFormat <> 0 Then
                ' Example: translator "A", code "B" and cells "xyz" give "A", CR, "B", CR, "xyz",
                ' which GetBraille splits at the first two carriage returns.
                brailleString = brlTranslator.TranslatorName.content & vbCr & brlTranslator.BrailleCodeName.content & vbCr & brlString
                bStatus = SetData(brailleFormat, brailleString, Not brlTranslator.CanDecontract)
            End If
            Return bStatus
        End Function

        Public Shared Function SetData(ByVal ClpbdDataFormat As ClipboardFormats, ByVal mData As String) As Integer
            Return SetData(ClpbdDataFormat, mData, True)
        End Function

        ''' <summary>
        ''' Throws when the clipboard cannot be opened or memory cannot be allocated; in the
        ''' allocation case the clipboard is closed before throwing.
        ''' </summary>
        Private Shared Function SetData(ByVal ClpbdDataFormat As Integer, ByVal mData As String, ByVal emptyFirst As Boolean) As Integer
            Dim iString As IntPtr = IntPtr.Zero
            Dim setDataResult As Integer = 0
            If OpenClipboard(IntPtr.Zero) <> 0 Then

                Dim data As Byte() = System.Text.Encoding.Unicode.GetBytes(mData)

                ' make double-null-terminated string
                Dim len As Integer = data.Length + 2
                ' Example: "ab" encodes to 4 bytes, so len is 6 and the two added zero bytes form
                ' one UTF-16 null character, which GetDataIntern relies on to cut off the text.
                ReDim Preserve data(len - 1)
                data(len - 2) = 0
                data(len - 1) = 0

                ' LMEM_FIXED makes the handle a direct pointer, so Marshal.Copy can write into it;
                ' the block is not freed here but handed to SetClipboardData.
                iString = LocalAlloc(LMEM_FIXED, data.Length)

                If Not iString.Equals(IntPtr.Zero) Then
                    Marshal.Copy(data, 0, iString, data.Length)

                    ' Without emptying, formats already on the clipboard stay beside the new one,
                    ' which SetBraille uses to keep print and braille data together.
                    If emptyFirst Then
                        EmptyClipboard()
                    End If

                    ' The handle goes through as a 32-bit integer because the declared signature
                    ' takes an Integer.
                    setDataResult = SetClipboardData(ClpbdDataFormat, iString.ToInt32())

                    CloseClipboard()
                Else
                    CloseClipboard()
                    Throw New Exception("Required memory can't be allocated")
                End If
            Else
                Throw New Exception("Unable to open clipboard")
            End If
            Return setDataResult
        End Function

        Public Shared Function GetData(ByVal ClpbdDataFormat As ClipboardFormats) As String
            Return GetDataIntern(ClpbdDataFormat)
        End Function

        ''' <summary>
        ''' Any exception is swallowed and the text gathered so far, usually "", is returned; the
        ''' OpenClipboard result is not checked.
        ''' </summary>
        Private Shared Function GetDataIntern(ByVal ClpbdDataFormat As Integer) As String
            Dim mData As String = ""
            Dim iString As IntPtr = IntPtr.Zero
            Dim iSize As Integer = 0

            Try
                OpenClipboard(IntPtr.Zero)

                If IsClipboardFormatAvailable(ClpbdDataFormat) <> 0 Then
                    iString = GetClipboardData(ClpbdDataFormat)

                    If Not iString.Equals(IntPtr.Zero) Then
                        ' LocalSize gives the block size, which can exceed the string, so the
                        ' decoded text is cut at the first null character.
                        iSize = LocalSize(iString)
                        Dim getData As Byte() = New Byte(iSize - 1) {}
                        Marshal.Copy(iString, getData, 0, iSize)

                        mData = System.Text.Encoding.Unicode.GetString(getData, 0, iSize)
                        mData = mData.Substring(0, mData.IndexOf(ChrW(0)))
                    End If
                Else
                    mData = ""
                End If

                CloseClipboard()
            Catch ex As Exception
            End Try

            Return mData
        End Function

        ''' <summary>
        ''' ByRef lets the call replace the caller's translator with the one named in the clipboard
        ''' data.
        ''' </summary>
        Public Shared Function GetBraille(ByRef brlTranslator As BrailleCodeObject) As String
            Dim nlpos As Integer
            ' Print context reads plain Unicode text without any contraction.
            If brlTranslator IsNot Nothing AndAlso brlTranslator.Context = enContext.print Then
                Return GetData(ClipboardFormats.CF_UNICODETEXT)
            End If
            ' Plain text is contracted only in braille context; with a Nothing translator or
            ' another context it is returned unchanged.
            If brailleFormat = 0 OrElse IsClipboardFormatAvailable(brailleFormat) = 0 Then
                Dim t As String = GetData(ClipboardFormats.CF_UNICODETEXT)
                If Not brlTranslator Is Nothing AndAlso brlTranslator.Context = enContext.braille Then
                    t = brlTranslator.Contract(t, False).content
                End If
                Return t
            Else
                ' get braille string off clipboard
                Dim brailleString As String = GetDataIntern(brailleFormat)
                ' Empty braille data is returned as is and the translator is left unchanged.
                If brailleString = "" Then Return brailleString

                Dim tlname As String = Nothing
                Dim trlName As String = Nothing
                nlpos = brailleString.IndexOf(Chr(13))
                ' A first field is taken only if the first CR is past position 0; without one the
                ' whole string is returned. If only one CR follows, the string minus its first
                ' field is returned and the translator is unchanged.
                If nlpos > 0 Then
                    ' first string is translator name
                    tlname = brailleString.Substring(0, nlpos)
                    ' pass remaining string on
                    brailleString = brailleString.Substring(nlpos + 1)
                    nlpos = brailleString.IndexOf(Chr(13))
                    ' if there is a second field, it is the braille code name
                    If nlpos > 0 Then
                        trlName = brailleString.Substring(0, nlpos)
                        ' pass remaining string on
                        brailleString = brailleString.Substring(nlpos + 1)
                        ' the needed translator name is primary
                        ' if translator name not found, lookup use the code name
                        Dim brlCOBJ As BrailleCodeObject = BrailleServices.FindBrailleCodeObjectByName(tlname)
                        ' The translator name is looked up first and the code name second; if both
                        ' fail, the caller's translator stays.
                        If brlCOBJ Is Nothing Then brlCOBJ = BrailleServices.FindBrailleCodeObjectByCodeName(trlName)
                        If brlCOBJ IsNot Nothing Then
                            brlTranslator = brlCOBJ
                        End If
                    End If
                End If
                Return brailleString
            End If
        End Function

        Public Shared Function Clear() As Boolean
            OpenClipboard(IntPtr.Zero)
            ' Converts the native result to Boolean: True when EmptyClipboard returned non-zero.
            Dim returnValue As Boolean = Not (EmptyClipboard() = 0)
            CloseClipboard()

            Return returnValue
        End Function

        Public Shared Function IsFormatAvailable(ByVal ClpbdDataFormat As ClipboardFormats) As Boolean
            ' Checks the format without opening the clipboard first.
            Return IsClipboardFormatAvailable(ClpbdDataFormat) <> 0
        End Function

    End Class
End Namespace
