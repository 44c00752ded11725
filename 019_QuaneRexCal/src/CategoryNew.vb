''' <summary>
''' Dialog that asks for a new category name and reports it through the done event. Show clears the
''' text box each time. OK passes the typed text, which is not checked and may be empty, while
''' Cancel passes an empty string. The event is raised before the form hides.
''' </summary>
Public Class CategoryNew


#Region "eventhandling"

    Public Event done(ByVal result As DialogResult, ByVal cat As String)

#End Region

#Region "new"
    Private WithEvents FormReader As Pronto.FormReader


    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

    Private Sub MyNew()
        ' Loads control texts from Calendar.xml and binds BT_OK as the default button and
        ' BT_Cancel as the cancel button.
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub


    Public Overloads Sub Show()
        TB_NewCategory.Text = ""
        MyBase.Show()
        TB_NewCategory.Focus()
        Me.BringToFront()
    End Sub

#End Region


    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        RaiseEvent done(DialogResult.OK, TB_NewCategory.Text)
        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(DialogResult.Cancel, "")
        Me.Hide()
    End Sub


End Class
