' Lets the user pick a speed from a list of whole numbers and choose whether to remember it. Init
' must run before the dialog is shown: it fills the list and stores the starting speed and
' checkbox state. OnOK compares against these and raises SpeedChanged only when the speed or the
' remember flag differs. OK and Cancel both just hide the form.
Namespace DaisyReader
Partial Public Class SpeedDlg

    Public Event SpeedChanged(ByVal nSpeed As Integer, ByVal bRemSpeed As Boolean)

    Private WithEvents oFR As Pronto.FormReader

    Public Sub New(ByVal sLocFile As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        oFR = New Pronto.FormReader(Me, False)
        oFR.LocalizeControls(sLocFile, "clsSpeedDlg")
        oFR.SetDefaultButton(btOk)
        oFR.SetCancelButton(btCancel)
    End Sub

    Dim nCrtSpeed As Integer
    Dim bRemSpeed As Boolean
    Public Sub Init(ByVal oData As Player.SpeedData, ByVal nCrtSpeed As Integer, _
        ByVal bRemSpeed As Boolean)

        'just the default
        Me.cbSaveSpeed.Checked = bRemSpeed
        Me.bRemSpeed = bRemSpeed
        Me.nCrtSpeed = nCrtSpeed

        lsSpd.Items.Clear()

        Dim nCnt As Integer
        ' The range is inclusive: a minimum of 1 and maximum of 4 gives items 1, 2, 3, 4, and if
        ' the minimum exceeds the maximum the list stays empty.
        For nCnt = oData.nMinSpd To oData.nMaxSpd
            Me.lsSpd.Items.Add(nCnt.ToString())
        Next

        lsSpd.Focus()

        'select current speed
        If lsSpd.Items.Count > 0 Then
            ' Items are strings, so the speed is matched as text; a speed outside the range yields
            ' -1 and leaves nothing selected.
            Dim nCrtSpeedIdx As Integer = Me.lsSpd.Items.IndexOf(nCrtSpeed.ToString)
            If nCrtSpeedIdx >= 0 Then
                Me.lsSpd.SelectedIndex = nCrtSpeedIdx
            End If
        End If

    End Sub
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        OnOK()
    End Sub
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        OnCancel()
    End Sub
    Private Sub OnOK()
        'check if the user changed anything
        Dim nNewSpeed As Integer = nCrtSpeed
        ' With no selection the starting speed is kept, so only a changed checkbox can raise the
        ' event.
        If Me.lsSpd.SelectedItem IsNot Nothing Then
            nNewSpeed = CType(Me.lsSpd.SelectedItem, Integer)
        End If

        If (nNewSpeed <> nCrtSpeed) Or (cbSaveSpeed.Checked <> bRemSpeed) Then
            RaiseEvent SpeedChanged(nNewSpeed, cbSaveSpeed.Checked)
        End If
        Me.Hide()
    End Sub
    Private Sub OnCancel()
        Me.Hide()
    End Sub
End Class
End Namespace
