''' <summary>
''' Shown while typing in contracted braille with a translator that decontracts whole words only:
''' the word is typed on in contracted braille, and OK raises done with its print text; Cancel
''' raises done with the word as it was, so the text stays unchanged.
''' </summary>
Friend Class Grade2Input

    Public Event done(ByVal result As DialogResult, ByVal old_txt As String, ByVal old_ptxt As Integer, ByVal old_cursor As Integer, ByVal new_txt As String)

    Private WithEvents FormReader As FormReader
    Private OldTxt As String = ""
    Private OldPtxt As Integer
    Private OldCursor As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
        ' Added after FormReader's, which selects the whole box on focus: the word is typed on at its end.
        AddHandler TB_Text.GotFocus, Sub() TB_Text.Select(TB_Text.TextLength, 0)
    End Sub

    ''' <summary>
    ''' txt is the word before the cursor (print) at position ptxt of the text, cur the cursor, NewTxt the
    ''' braille just typed. The box holds the word in contracted braille followed by NewTxt, to be typed on.
    ''' </summary>
    Friend Overloads Sub Show(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String)
        OldTxt = txt
        OldPtxt = ptxt
        OldCursor = cur
        TB_Text.Text = clsGrade2Translator.Contract(txt) & NewTxt
        TB_Text.SelectionStart = TB_Text.Text.Length
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Text)
    End Sub

    ''' <summary>The contracted word is decontracted; the spaces or line end typed after it are kept.</summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        Dim word As String = TB_Text.Text.TrimEnd(" "c, ChrW(13))
        Dim tail As String = TB_Text.Text.Substring(word.Length)
        RaiseEvent done(DialogResult.OK, OldTxt, OldPtxt, OldCursor, clsGrade2Translator.Decontract(word) & tail)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, OldTxt, OldPtxt, OldCursor, OldTxt)
    End Sub

End Class
