' Dialog for the altitude the barometer uses, kept in Ambient.settings.AltitudeForBarometer as an
' integer in hundredths of a meter. Show fills the box from that setting, converting to feet when
' Config.Ambient_feet is set. OK converts the entry back, stores it and saves the settings.
Option Explicit On 
Option Strict On

Friend Class CalibrateBarometer
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Call MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With
    End Sub

    '-----------------------------------------------------------------------------------------

    Friend Overloads Sub Show()
        MyBase.Show()

        ' Converts hundredths to meters, e.g. 12345 becomes 123.45, shown as 123.5 (or 405.0 in
        ' feet).
        Dim altitude As Double = Ambient.settings.AltitudeForBarometer / 100
        If Config.Ambient_feet Then altitude = 3.2808398950131235 * altitude
        TB_Altitude.Text = altitude.ToString("F1", MyCultureInfo)

        FormReader.SetInitialFocus(TB_Altitude)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ReadLines()
        Me.Hide()
    End Sub

    ' Handles Cancel button press.
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub ReadLines()
        Try
            Dim altitude As Double = Convert.ToDouble(TB_Altitude.Text, MyCultureInfo)
            If Config.Ambient_feet Then altitude = 0.3048 * altitude
            ' Convert.ToInt32 rounds to the nearest integer, so 123.456 m is stored as 12346;
            ' unparsable or out-of-range input throws and leaves the setting unchanged.
            Dim altitudeforbarometer As Integer = Convert.ToInt32(altitude * 100)
            Ambient.settings.AltitudeForBarometer = altitudeforbarometer
        Catch ex As Exception
        End Try
        ' Runs even when parsing failed, so the unchanged settings are saved again.
        Ambient.SaveSettings()
    End Sub


End Class
