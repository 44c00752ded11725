''' <summary>
''' Clipboard data for Pronto
''' </summary>
Public Class Clipboard

    ''' <summary>
    ''' Clipboard format for Braille
    ''' </summary>
    Public Const CLIPBOARD_FORMAT_BRAILLE As String = "BrailleData"

    ''' <summary>
    ''' Windows CE coredll entry points for opening and closing the clipboard, placing data on it
    ''' and allocating the local memory block that carries the data.
    ''' </summary>
    Private Declare Function OpenClipboard Lib "coredll" (ByVal hwnd As IntPtr) As UInteger
    Private Declare Function CloseClipboard Lib "coredll" () As UInteger
    Private Declare Function SetClipboardData Lib "coredll" (ByVal format As UInteger, ByVal hMem As IntPtr) As IntPtr
    Private Declare Function LocalAlloc Lib "coredll" (ByVal flags As UInteger, ByVal nBytes As UInteger) As IntPtr
    Private Declare Function LocalFree Lib "coredll" (ByVal hMem As IntPtr) As IntPtr
    Private Declare Function RegisterClipboardFormat Lib "coredll" (ByVal formatName As String) As UInteger
    Private Const LMEM_FIXED As UInteger = &H0
    Private Const LMEM_ZEROINIT As UInteger = &H40
    ''' <summary>
    ''' The block is fixed and zero-filled, so the handle can be written to directly as a pointer.
    ''' </summary>
    Private Const LPTR As UInteger = (LMEM_FIXED Or LMEM_ZEROINIT)

    ''' <summary>
    ''' Registered when the type initializes; a zero result means registration failed, and
    ''' CopyBraille then throws NotSupportedException.
    ''' </summary>
    Private Shared brlFormat As UInteger = RegisterClipboardFormat(CLIPBOARD_FORMAT_BRAILLE)

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
        brlFormat = RegisterClipboardFormat(CLIPBOARD_FORMAT_BRAILLE)
    End Sub

    ''' <summary>
    ''' Copies a braille document to the clipboard
    ''' </summary>
    ''' <param name="dots">Document to copy</param>
    ''' <returns>True on success</returns>
    Public Shared Function CopyBraille(ByVal dots() As Byte) As Boolean
        ' Test the input value
        If brlFormat = 0 Then
            Throw New NotSupportedException("The Braille format is not registered")
        ElseIf dots Is Nothing OrElse dots.Length = 0 Then
            Throw New ArgumentException("dots null or 0 length")
        End If
        Dim res As IntPtr
        If OpenClipboard(IntPtr.Zero) Then
            ' Fill in the header
            ' The document size comes first
            Dim h As IntPtr = LocalAlloc(LPTR, 4 + dots.Length)
            If h = IntPtr.Zero Then
                CloseClipboard()
                Throw New Exception("Failed to allocate memory for the dots")
            End If

            ' The block holds a 4-byte length followed by the dots; for example, 10 dots give a
            ' 14-byte block with 10 in the first four bytes and the dots from offset 4.
            Runtime.InteropServices.Marshal.WriteInt32(h, dots.Length)
            ' Copy the dots themselves
            Runtime.InteropServices.Marshal.Copy(dots, 0, New IntPtr(h.ToInt64 + 4), dots.Length)
            ' When the call returns the same handle, the clipboard owns the block, so it must not
            ' be freed.
            res = SetClipboardData(brlFormat, h)
            CloseClipboard()
            If res = h Then
                Return True
            End If
            ' The block is freed here only when SetClipboardData did not accept it.
            LocalFree(h)
        End If
        ' Also reached when the clipboard cannot be opened; an allocation failure throws instead.
        Return False
    End Function

End Class
