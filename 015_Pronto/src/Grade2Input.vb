''' <summary>
''' Shown while typing in contracted braille: offers the print text of the contracted word just
''' typed for correction. OK raises done with the edited text; Cancel raises done with the word as
''' it was typed, so the text stays unchanged.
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
    End Sub

    ''' <summary>
    ''' txt is the typed word at position ptxt of the text, cur the cursor, NewTxt its print text.
    ''' </summary>
    Friend Overloads Sub Show(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String)
        OldTxt = txt
        OldPtxt = ptxt
        OldCursor = cur
        TB_Text.Text = NewTxt
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Text)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        RaiseEvent done(DialogResult.OK, OldTxt, OldPtxt, OldCursor, TB_Text.Text)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, OldTxt, OldPtxt, OldCursor, OldTxt)
    End Sub

End Class
