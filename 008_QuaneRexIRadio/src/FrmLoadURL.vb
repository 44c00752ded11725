' Collects a station name and URL from the user and turns them into a Station that listeners
' receive through NewStationAdded. Both fields must be non-empty before anything else happens.
' URLs that look like playlists are handed to Util.ParseURL, and any other URL becomes a Station
' as typed. The form is hidden, not closed, on each exit path.
Imports Pronto.ERwin
Imports Pronto.StandardDialogs
Imports System.Windows.Forms
Imports System.Drawing.Color

Public Class FrmLoadURL
    Private WithEvents fr As Pronto.FormReader
    Public Event NewStationAdded(ByVal sta As Station)

#Region "Form Events"

    Public Sub New()
        InitializeComponent()
        fr = New Pronto.FormReader(Me, False)
        fr.LocalizeControls("IRadio.xml", Nothing)
        fr.SetDefaultButton(BtnOK)
        fr.SetCancelButton(BtnCancel)
        fr.SetInitialFocus(txtStationName)
    End Sub

#End Region

#Region "Form Controls Events"

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click

        ' The name is checked before the URL, so only the first empty field is reported and
        ' focused.
        If String.IsNullOrEmpty(txtStationName.Text) Then
            txtStationName.Focus()
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_NoNameProvidedForTheCustomStation, FrmInternetRadio.localizationStrings.msg_NoNameProvidedForTheCustomStation, MsgBox.enMessageType.hint)
        ElseIf String.IsNullOrEmpty(txtURL.Text) Then
            txtURL.Focus()
            MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_NoURLProvidedForTheCustomStation, FrmInternetRadio.localizationStrings.msg_NoURLProvidedForTheCustomStation, MsgBox.enMessageType.hint)
        Else
            If Is_Playlist_File(txtURL.Text) Then
                'it is a playlist
                Dim sta As Station = Util.ParseURL(txtURL.Text, txtStationName.Text)
                ' ParseURL can return Nothing, in which case no event is raised but the form still
                ' hides after the message.
                If Not sta Is Nothing Then
                    RaiseEvent NewStationAdded(sta)
                Else
                    MsgBox.ShowMessage(FrmInternetRadio.localizationStrings.msg_InvalidStationURL, FrmInternetRadio.localizationStrings.msg_InvalidStationURL, MsgBox.enMessageType.hint)
                End If
                Me.Hide()
            Else
                ' A non-playlist URL is taken as a direct stream address, with no parsing or
                ' validation.
                Dim sta As New Station(txtStationName.Text, txtURL.Text, "", 0, False)
                RaiseEvent NewStationAdded(sta)
                Me.Hide()
            End If
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Hide()
    End Sub

    Private Function Is_Playlist_File(ByVal url As String) As Boolean
        If url.Contains(".pls") Or url.EndsWith(".m3u") Or url.EndsWith(".wmx") Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
