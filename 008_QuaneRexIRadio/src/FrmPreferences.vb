Imports Pronto.ERwin
Imports Pronto.StandardDialogs
Imports System.Windows.Forms
Imports System.Drawing.Color

Public Class FrmPreferences

    Private WithEvents fr As Pronto.FormReader

#Region "Form Events"

    Public Sub New()
        InitializeComponent()
        fr = New Pronto.FormReader(Me, False)
        fr.LocalizeControls("IRadio.xml", Nothing)
        fr.SetDefaultButton(btnOK)
        fr.SetCancelButton(btnCancel)
        fr.SetInitialFocus(chkPlayinBackground)
    End Sub

#End Region

#Region "Form Methods"

    ''' <summary>
    ''' The checkbox is reloaded on every showing, so a value left unconfirmed by Cancel does not
    ''' persist into the next visit.
    ''' </summary>
    Public Sub Show()
        chkPlayinBackground.Checked = FrmRadioStationsManager.preferences.playInBackground
        MyBase.Show()
        Me.BringToFront()
        chkPlayinBackground.Focus()
    End Sub

#End Region

#Region "Form Controls"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The file is only rewritten when the value actually changed.
        If chkPlayinBackground.Checked <> FrmRadioStationsManager.preferences.playInBackground Then
            FrmRadioStationsManager.preferences.playInBackground = chkPlayinBackground.Checked
            FrmRadioStationsManager.preferences.SaveToFile()
        End If

        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

#End Region

End Class
