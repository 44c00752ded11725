' Shows a song information dialog listing title, position, duration as hh:mm:ss and channel mode,
' with labels taken from the Options strings and captions localized from the SongInfo section.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Mp3Player

Public Class InfoDlg
    Private Const sMainSection As String = "SongInfo"
    Private Const sMono As String = "Mono"
    Private Const sStereo As String = "Stereo"
    Private oFR As Pronto.FormReader
    Private oSet As Options

    Public Sub New(ByVal oSettings As Options)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Init(oSettings)

    End Sub

    Private Sub Init(ByVal oSettings As Options)
        oSet = oSettings
        oFR = New Pronto.FormReader(Me, False)
        oFR.LocalizeControls("MediaPlayer.xml", sMainSection)
        oFR.SetDefaultButton(btClose)
    End Sub

    Private Sub btClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btClose.Click
        Hide()
    End Sub

    ''' <summary>
    ''' Clears the list on each call so repeated calls replace rather than append; one channel is
    ''' shown as Mono, any other count as Stereo.
    ''' </summary>
    Public Sub SetInfo(ByVal oInfo As Pronto.Audio.MP3Player.Info, ByVal sTitle As String, ByVal sPos As String)
        lsInfo.Items.Clear()
        Dim sStereoMode As String = sStereo
        If oInfo.Channels = 1 Then sStereoMode = sMono
        lsInfo.Items.Add(oSet.Strings.Title + ": " + sTitle)
        lsInfo.Items.Add(oSet.Strings.Position + ": " + sPos)
        Dim nSec, nMin, nHour As Integer
        nSec = oInfo.Duration
        ' Duration in seconds is split by integer division: 3725 gives 1 hour with 125 left over,
        ' then 2 minutes and 5 seconds, shown as 01:02:05.
        nHour = nSec \ (60 * 60)
        nSec = nSec - (nHour * 60 * 60)
        nMin = nSec \ 60
        nSec = nSec - (nMin * 60)
        lsInfo.Items.Add(oSet.Strings.Duration + ": " + nHour.ToString("00") + ":" + nMin.ToString("00") + ":" + nSec.ToString("00"))
        lsInfo.Items.Add(sStereoMode)
    End Sub
End Class

End Namespace
