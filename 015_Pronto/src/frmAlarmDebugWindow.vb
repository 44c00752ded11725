' A debug form whose timer shows the local date and time and the next alarm's date and time. On
' each tick it clears and rebinds the list box to AlarmManager's debug alarm list. Closing the
' form stops the timer.
#Region "Imports"
#End Region

#Region "frmDebugWindow"
Friend Class frmAlarmDebugWindow

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu

    End Sub

    Private Sub Timer1_Tick_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.TextBox1.Text = DateTime.GetLocalTime.ToShortDateString
        Me.TextBox2.Text = DateTime.GetLocalTime.ToLongTimeString

        Me.TextBox3.Text = DateTime.GetNextAlarmTime.ToShortDateString
        Me.TextBox4.Text = DateTime.GetNextAlarmTime.ToLongTimeString

        Me.ListBox1.DataSource = Nothing
        Me.ListBox1.DataSource = AlarmManager.DebugAlarmList()
    End Sub


    Private Sub frmDebugWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Timer1.Enabled = False
    End Sub
End Class
#End Region
