' Runs a modeless search-and-replace dialog. Show fills the controls from a search-data object. OK
' or Cancel writes the control values back into that same object, records which button was used,
' hides the form and raises done with the object. When the data has a braille translation in
' braille context, the two text fields are edited as braille strings and capitals is forced on;
' otherwise plain text and the capitals checkbox apply. Show must run before either button is
' clicked, because ReadData uses the stored object.
Imports Pronto.BrailleCoding
Imports Evvelio.Net.Storage
Friend Class SearchReplace

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu
        Me.MyNew()
    End Sub

#Region " Variablen "

    ''' <summary>
    ''' The caller's object, changed in place by ReadData and handed back through done; it stays
    ''' Nothing until Show is called.
    ''' </summary>
    Private data As clsDlgSearchData

    Private WithEvents FormReader As FormReader

#End Region

#Region " Events "

    Public Event done(ByVal data As clsDlgSearchData)

#End Region

#Region " Methoden "

    Private Sub MyNew()
        ' Localizes the controls from Editor.xml and makes BT_OK and BT_Cancel the form's default
        ' and cancel buttons.
        Me.FormReader = New FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With
    End Sub

    Public Overloads Sub Show(ByVal data As clsDlgSearchData)
        Me.data = data
        With data
            If Not (.BrlTrans Is Nothing) AndAlso .BrlTrans.Context = enContext.braille Then
                Me.TB_SearchFor.BrailleText = New BrailleString(.SearchFor, .BrlTrans.BrlCuID)
                Me.TB_SearchFor.SetSelectedBrailleCode(.BrlTrans, False)
                Me.TB_Replace.BrailleText = New BrailleString(.ReplaceWith, .BrlTrans.BrlCuID)
                Me.TB_Replace.SetSelectedBrailleCode(.BrlTrans, False)
                ' Braille mode checks and locks the capitals box, matching ReadData, which stores
                ' capitals as True in that mode.
                Me.CB_Capitals.Checked = True
                Me.CB_Capitals.Enabled = False
            Else
                Me.TB_SearchFor.Text = .SearchFor
                Me.TB_Replace.Text = .ReplaceWith
                Me.CB_Capitals.Checked = .capitals
                Me.CB_Capitals.Enabled = True
            End If
            Me.CB_WholeWords.Checked = .word
            Me.CB_Backwards.Checked = .back
            Me.CB_Replace.Checked = .Replace
            ' On a read-only editor both replace controls are disabled, but CB_Replace keeps its
            ' loaded checked state, so ReadData can still return Replace as True.
            If .RichEd.ReadOnlyFlag Then
                Me.CB_Replace.Enabled = False
                Me.TB_Replace.Enabled = False
            Else
                Me.CB_Replace.Enabled = True
                ' Set here as well, because CheckedChanged does not fire when the loaded value
                ' matches the current one.
                Me.TB_Replace.Enabled = Me.CB_Replace.Checked
            End If
        End With
        MyBase.Show() ' first: a control of a hidden form takes no focus (Mono), the dialog would open on OK
        Me.Focus()
        Me.TB_SearchFor.Focus()
    End Sub

#End Region

#Region " Ereignisbehandlungsmethoden "

    Private Sub BtOK_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles BT_OK.Click
        DoSearchClick()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoCancelClick()
    End Sub

    Private Sub CbReplace_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles CB_Replace.CheckedChanged
        Me.TB_Replace.Enabled = Me.CB_Replace.Checked
        If Me.CB_Replace.Checked Then
            Me.TB_Replace.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cancel still copies every control value into data and differs from search only in setting
    ''' result to Cancel, so the done handler has to check result.
    ''' </summary>
    Private Sub DoCancelClick()
        Call ReadData(DialogResult.Cancel)
        Editor.SuppressEditorMessage = True
        Me.Hide()
        RaiseEvent done(data)
    End Sub

    Private Sub DoSearchClick()
        Call ReadData(DialogResult.Yes)
        Editor.SuppressEditorMessage = True
        Me.Hide()
        RaiseEvent done(data)
    End Sub

    ''' <summary>
    ''' Uses the same braille test as Show, so each field is read in the format it was filled with.
    ''' </summary>
    Private Sub ReadData(ByVal result As DialogResult)
        With data
            If Not (.BrlTrans Is Nothing) AndAlso .BrlTrans.Context = enContext.braille Then
                .SearchFor = Me.TB_SearchFor.BrailleText.content
                .ReplaceWith = Me.TB_Replace.BrailleText.content
                .capitals = True
            Else
                .SearchFor = Me.TB_SearchFor.Text
                .ReplaceWith = Me.TB_Replace.Text
                .capitals = Me.CB_Capitals.Checked
            End If
            .word = Me.CB_WholeWords.Checked
            .back = Me.CB_Backwards.Checked
            .Replace = Me.CB_Replace.Checked
            .result = result
        End With
    End Sub

#End Region

End Class
