''' <summary>
''' Runs a non-modal search dialog. Show fills the search box and three check boxes from a
''' clsFindParam, then shows the window and brings it to the front. OK builds a new clsFindParam
''' from the controls and raises done with OK. Cancel raises done with Cancel and Nothing, so
''' handlers must check the result before reading the parameter.
''' </summary>
Public Class Find

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader
    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal param As clsFindParam)

    Private Sub MyNew()

        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
    ''' <summary>
    ''' The passed object is only read here and never stored, so edits in the dialog reach the
    ''' caller only through the new object that done delivers.
    ''' </summary>
    Public Overloads Sub Show(ByVal p As clsFindParam)
        TB_SearchFor.Text = p.SearchFor
        CB_Subject.Checked = p.InSubject
        CB_Location.Checked = p.InLocation
        CB_backwards.Checked = p.backw

        Me.Focus()
        TB_SearchFor.Focus()

        MyBase.Show()
        Me.BringToFront()

    End Sub


    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        cancel()
    End Sub

    Private Sub SaveAndExit()
        Dim p As New clsFindParam
        p.SearchFor = TB_SearchFor.Text
        p.InSubject = CB_Subject.Checked
        p.InLocation = CB_Location.Checked
        p.backw = CB_backwards.Checked
        RaiseEvent done(Windows.Forms.DialogResult.OK, p)
    End Sub
    Private Sub cancel()
        RaiseEvent done(Windows.Forms.DialogResult.Cancel, Nothing)
    End Sub
End Class

''' <summary>
''' The defaults search subject and location, forwards, with empty text.
''' </summary>
Public Class clsFindParam
    Public SearchFor As String = ""
    Public InSubject As Boolean = True
    Public InLocation As Boolean = True
    Public backw As Boolean = False
End Class
