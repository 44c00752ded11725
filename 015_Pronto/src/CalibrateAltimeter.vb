' Dialog for entering the current altitude. Showing it clears the text box and asks Ambient for an
' altitude, passing SetAltitude as the callback. OK parses the box, converts feet to meters when
' Config.Ambient_feet is set, and hands the result to Ambient.SetAltitude.
Option Explicit On 
Option Strict On

Friend Class CalibrateAltimeter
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

        ' Clearing the box lets SetAltitude fill in the reported value; once the user has typed
        ' something, the callback leaves the entry alone.
        TB_Altitude.Text = ""
        Call Ambient.RequAltitude(AddressOf SetAltitude)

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

    Private Sub SetAltitude(ByVal altitude As Double)
        ' Only set it, when the user hasn't changed already
        If TB_Altitude.Text = "" Then
            ' Converts meters to feet for display, e.g. 100 m becomes 328.1 after F1 formatting.
            If Config.Ambient_feet Then altitude = 3.2808398950131235 * altitude
            TB_Altitude.Text = altitude.ToString("F1", MyCultureInfo)
            TB_Altitude.SelectAll()
        End If
    End Sub

    Private Sub ReadLines()
        Try
            Dim altitude As Double = Convert.ToDouble(TB_Altitude.Text, MyCultureInfo)
            ' Converts feet back to meters, e.g. 328.1 ft gives about 100.005 m; text that does
            ' not parse throws, is swallowed, and nothing is set.
            If Config.Ambient_feet Then altitude = 0.3048 * altitude
            Ambient.SetAltitude(altitude, Nothing)
        Catch ex As Exception
        End Try
    End Sub


End Class
