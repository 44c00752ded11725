''' <summary>
''' Controls and layout come from InitializeComponent in the designer partial.
''' </summary>
Public Class PrintText
    ''' <summary>
    ''' Supplies the text to print: page -1 is the marked block; the text comes in blocks of
    ''' blocksize characters, or through the clipboard (see Editor.Print_GetText).
    ''' </summary>
    Public Delegate Function fnGetText(ByVal page As Integer, ByVal block As Integer, ByVal blocksize As Integer, ByRef UseClipboard As Boolean, ByRef position As Integer) As String

    Private Shared dlg As PrintText

    ''' <summary>
    ''' Opens the print dialog for a text of pagecount pages with the cursor on page. The dialog's
    ''' printing (ranges, copies, printer profiles) belongs to the Editor's print job.
    ''' </summary>
    Public Overloads Shared Sub Show(ByVal marked As Boolean, ByVal pagecount As Integer, ByVal page As Integer, ByVal GetText As fnGetText)
        If dlg Is Nothing Then dlg = New PrintText
        dlg.Show()
    End Sub
End Class
