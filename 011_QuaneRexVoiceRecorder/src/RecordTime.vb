' Lets the user edit a recording time in whole minutes and reports it through OnDialogResult. Show
' divides the value it is given by MINUTE for display. OK parses the text, checks it against
' MIN_TIME and MAX_TIME, then raises the event with the minutes multiplied back by MINUTE and
' hides the form. Invalid input shows a message and leaves the form open.
Imports Pronto.StandardDialogs
Imports Pronto
Public Class RecordTime
#Region "Declarations"
    Private MIN_TIME As Integer = 10
    Private MAX_TIME As Integer = 120
    Private Const MINUTE As Integer = 60000

    Private WithEvents oFR As Pronto.FormReader
    Public Event OnDialogResult(ByVal dialogResult As System.Windows.Forms.DialogResult, ByVal value As Integer)
    Public Event OnWrongValue(ByVal minVal As Integer, ByVal maxVal As Integer)
    Private str As Voice_Strings

#End Region

#Region "Constructors"
    Public Sub New(ByVal strings As Voice_Strings)
        MyBase.New()

        ' Make the required call to the Windows Forms Designer
        InitializeComponent()

        Init()

        ' str is set after Init, which does not read it; only ErrorOccured uses it.
        str = strings
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the local language strings for form's elements
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init()
        oFR = New Pronto.FormReader(Me, False)

        'Localize texts
        oFR.LocalizeControls("Voice.xml", Nothing)

        'Set default button
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)

        txtRecTime.Text = "10"
    End Sub

    Public Overloads Sub Show(ByVal value As Integer)
        txtRecTime.Focus()
        Try
            ' The / operator gives a Double, so 600000 shows as 10 but 90000 shows as 1.5, which
            ' Integer.Parse in OK later rejects.
            txtRecTime.Text = value / MINUTE
        Catch ex As Exception

        End Try
        MyBase.Show()
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Dim newVal As Integer
        Try
            ' Empty or non-numeric text makes Parse throw and leads to the error message.
            newVal = Integer.Parse(txtRecTime.Text)
        Catch ex As Exception
            ErrorOccured()
            Return
        End Try


        ' Both bounds are inclusive: 10 and 120 pass, 121 fails, and 10 is sent on as 600000.
        If (newVal < MIN_TIME Or newVal > MAX_TIME) Then
            ErrorOccured()
            Return
        End If
        RaiseEvent OnDialogResult(Windows.Forms.DialogResult.OK, newVal * MINUTE)

        Me.Hide()
    End Sub

    Private Sub ErrorOccured()
        txtRecTime.Focus()
        Dim msg As String = String.Format(str.Msg_Invalid_Time_Value, MIN_TIME, MAX_TIME)
        MsgBox.Show(msg, msg, CType(0, MsgBox.enButtons), CType(2, MsgBox.enDefaultBt), Nothing)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub
#End Region

End Class
