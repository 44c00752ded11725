' Shows a list of books sorted by title and reports the user's pick through BookSelected, while
' announcing each highlighted entry through PlayTitle. The constructor links the FormReader to the
' OK and Cancel buttons and loads localized text, and Init must be called with the books before
' the dialog is shown. The shared flag bNoBooks marks when the list holds only a placeholder
' message, so the selection and OK paths never cast that string to a book.
Imports Pronto

Namespace DaisyReader
Public Class BookListDlg

    Public Shadows Event BookSelected(ByVal b As Player.Book)
    Public Shadows Event PlayTitle(ByVal b As Player.Book)

    Public WithEvents oFR As Pronto.FormReader

    ''' <summary>
    ''' True while the list shows only the no-books message string instead of Book items.
    ''' </summary>
    Private bNoBooks As Boolean

    Private oStrings As Strings.BooklistStrings

    Public Sub New(ByVal sLocFile As String)

        InitializeComponent()

        oStrings = New Strings.BooklistStrings

        oFR = New FormReader(Me, False)

        oFR.SetDefaultButton(Me.btOk)
        oFR.SetCancelButton(Me.btCancel)

        oFR.LocalizeControls(sLocFile, "clsBookListDlg")

        oFR.LocalizeStrings(oStrings, sLocFile, "")

    End Sub

    Public Sub Init(ByVal Books As List(Of Player.Book))
        ' Sorts the caller's list in place before the list box is filled.
        Books.Sort(AddressOf Comparer)

        lsBooks.Items.Clear()

        For Each b As Player.Book In Books
            Me.lsBooks.Items.Add(b)
        Next

        bNoBooks = False

        If lsBooks.Items.Count <= 0 Then
            bNoBooks = True
            Me.lsBooks.Items.Add(oStrings.GetVal("msg_no_books"))
        End If

        lsBooks.Focus()
        ' Index 0 is selected after bNoBooks is set, so the SelectedIndexChanged handler that may
        ' fire here sees the right flag; the list is never empty here because of the placeholder.
        lsBooks.SelectedIndex = 0
    End Sub


    Private Function Comparer(ByVal book1 As Player.Book, ByVal book2 As Player.Book) As Integer
        ' Leading spaces are ignored, so " Zebra" sorts after "Apple" rather than first.
        Return String.Compare(book1.sBookTitle.TrimStart(), book2.sBookTitle.TrimStart())
    End Function

#Region "Control Events"
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        OnOK()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        OnCancel()
    End Sub

    Private Sub lsBooks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsBooks.SelectedIndexChanged
        PlayBookTitle(lsBooks.SelectedIndex)
    End Sub

    Private Sub lsBooks_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsBooks.GotFocus
        PlayBookTitle(lsBooks.SelectedIndex)
    End Sub
#End Region

    Private Sub OnOK()
        Me.Hide()

        If bNoBooks Then Return

        Dim n As Integer = Me.lsBooks.SelectedIndex

        If n >= 0 AndAlso n < Me.lsBooks.Items.Count Then
            RaiseEvent BookSelected(DirectCast(Me.lsBooks.Items(n), Player.Book))
        End If
    End Sub

    Private Sub OnCancel()
        Me.Hide()
    End Sub

    Private Sub PlayBookTitle(ByVal nIndex As Integer)
        If bNoBooks Then Return

        If nIndex >= 0 AndAlso nIndex < Me.lsBooks.Items.Count Then
            RaiseEvent PlayTitle(DirectCast(Me.lsBooks.Items(nIndex), Player.Book))
        End If
    End Sub

    Private Sub oFR_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles oFR.ON_SpeechOut
        ' Blanks what the form reader would speak for the book list, except for focused-element
        ' messages or when only the placeholder is shown.
        If C.C Is lsBooks AndAlso Not FormReader.IsFocusedElementMessage AndAlso Not bNoBooks Then
            content = String.Empty
            label = String.Empty
        End If
    End Sub

End Class
End Namespace
