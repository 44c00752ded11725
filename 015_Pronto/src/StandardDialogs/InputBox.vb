' Shows a reusable non-modal prompt that asks for one line of text and reports the outcome through
' a callback instead of a return value. Show creates a single shared form on first use and
' re-initializes it on every call. init stores the callback and cookie, resets the fields and
' displays the form. The OK or Cancel handler then hides the form and invokes the stored callback.
Imports Pronto.Keyboard

Namespace StandardDialogs
''' <summary>
''' simple input of a string
''' </summary>
Public Class InputBox

    ''' <summary>
    ''' One instance serves all callers. Show creates it lazily, and it is kept after hiding, so it
    ''' is reused for every later prompt.
    ''' </summary>
    Private Shared InputBoxObject As InputBox = Nothing
    Private WithEvents FormReader As FormReader
    Public Delegate Sub InputBoxDone(ByVal DlgResult As DialogResult, ByVal input As String, ByRef cookie As Object)

    ''' <summary>
    ''' Set by init and read by the button handlers. A second Show before either button is pressed
    ''' overwrites it and the cookie, so the earlier caller receives no result.
    ''' </summary>
    Dim MyCallBackFn As InputBoxDone
    Dim MyCookie As Object

#Region "interface"
    ''' <summary>
    ''' inits the box and shows it
    ''' </summary>
    ''' <param name="msg">message to show</param>
    ''' <param name="callback_fn">result of the input</param>
    ''' <param name="cookie">remembered by the box and returned in the result</param>
    Public Shared Sub Show(ByVal msg As String, ByVal IsPassword As Boolean, ByVal callback_fn As InputBoxDone, Optional ByRef cookie As Object = Nothing)
        If InputBoxObject Is Nothing Then
            InputBoxObject = New InputBox
        End If
        ' The cookie is passed on by value here, so changes the callback makes through its ByRef
        ' parameter reach MyCookie, not the variable given to Show.
        InputBoxObject.init(msg, IsPassword, callback_fn, cookie)
    End Sub

#End Region

    Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        FormReader.SetDefaultButton(Me.BtOK)
        FormReader.SetCancelButton(Me.Btcancel)
        MyCallBackFn = Nothing
    End Sub

    Private Sub init(ByVal msg As String, ByVal IsPassword As Boolean, ByVal callback_fn As InputBoxDone, ByVal cookie As Object)
        TB_Message.ShowWholeWords = Braille.BrailleSettings.WholeWordsOnMessages
        MyCallBackFn = callback_fn
        MyCookie = cookie
        TB_Message.Text = msg
        If IsPassword Then
            ' Masks the input with the first character of the configured password string.
            TB_Input.PasswordChar = Strings.General.PasswordCharacter(0)
        Else
            TB_Input.PasswordChar = " "c
        End If
        ' Clears text left from the previous prompt, because the same form is reused.
        TB_Input.Text = ""

        FormReader.SetInitialFocus(TB_Message)

        MyBase.Show()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
        ' Cancel reports an empty string regardless of what was typed.
        MyCallBackFn.Invoke(DialogResult.Cancel, "", MyCookie)
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Me.Hide()
        MyCallBackFn.Invoke(DialogResult.OK, TB_Input.Text, MyCookie)
    End Sub

End Class
End Namespace
