' Shows a dialog that turns reminders, and reminder sound, on or off for an AlarmReminderSettings
' object. The constructor localizes the controls from Calendar.xml and sets the default and cancel
' buttons. Show loads the object's flags into the checkboxes and keeps a reference to the object.
' OK writes the checkboxes back into that same object, stores it in Calendar.xml and raises done
' with OK. Cancel only raises done with Cancel.
Imports Pronto

Public Class ReminderSettings

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub 'New

    ' Form
    Private WithEvents FormReader As FormReader
    ' Variables
    Private sett As AlarmReminderSettings
    ' Events
    Public Event done(ByVal result As DialogResult)

    ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''    
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With 'FormReader
    End Sub 'MyNew
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Public Overloads Sub Show(ByVal settings As AlarmReminderSettings)
        ' The reference is kept so that SaveAndExit can write into the caller's object, so Show
        ' must run before OK is pressed.
        sett = settings
        CB_Remind.Checked = settings.RemindMe
        CB_RemindWithSound.Checked = settings.RemindWithSound
        ' Set here as well, because CheckedChanged does not fire when Checked keeps its value.
        CB_RemindWithSound.Enabled = CB_Remind.Checked
        Focus()
        CB_Remind.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub 'Show
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles BT_Cancel.Click
        Cancel()
    End Sub 'BtCancel_Click
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub 'BtOK_Click
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Private Sub CbRemind_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Remind.CheckedChanged
        ' Keeps the sound option usable only while reminders are on.
        CB_RemindWithSound.Enabled = CB_Remind.Checked
    End Sub 'CbRemind_CheckStateChanged
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Private Sub SaveAndExit()
        sett.RemindMe = CB_Remind.Checked
        sett.RemindWithSound = CB_RemindWithSound.Checked
        ' The caller sees the new flags without reloading, because sett is the same object that
        ' was passed to Show.
        Pronto.FormReader.WriteUserData(sett, "Calendar.xml", "")
        RaiseEvent done(System.Windows.Forms.DialogResult.OK)
    End Sub 'SaveAndExit
    ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Private Sub Cancel()
        RaiseEvent done(System.Windows.Forms.DialogResult.Cancel)
    End Sub 'Cancel
End Class 'ReminderSettings
