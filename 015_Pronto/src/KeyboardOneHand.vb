Imports Pronto.StandardDialogs

''' <summary>
''' Settings of one-hand braille input (Keyboard.OneHand): the function of each of the braille
''' keys B1..B9, B0, the time a half-entered cell waits for its second chord, and the macros
''' ("in=out" dot chords, separated by commas).
''' </summary>
Friend Class KeyboardOneHand

    ''' <summary>
    ''' B14, B25, B36, B78 and B90 enter the dot pair in the left half with the first chord and in
    ''' the right half with the second; empty stands for an empty half; macro keys form a chord
    ''' that a macro turns into a cell; ignore keys are not read at all.
    ''' </summary>
    Friend Enum KeyFunctions
        ignore = 0
        B14
        B25
        B36
        B78
        B90
        empty
        macro
    End Enum

    ''' <summary>
    ''' Integers (KeyFunctions values) so that Pronto.xml can hold them. By default the keys of
    ''' either hand enter the same dot pairs, and B0 is the empty key.
    ''' </summary>
    Friend Class KeyboardOneHand_Settings
        Public B1 As Integer = KeyFunctions.B14
        Public B2 As Integer = KeyFunctions.B25
        Public B3 As Integer = KeyFunctions.B36
        Public B4 As Integer = KeyFunctions.B14
        Public B5 As Integer = KeyFunctions.B25
        Public B6 As Integer = KeyFunctions.B36
        Public B7 As Integer = KeyFunctions.B78
        Public B8 As Integer = KeyFunctions.B78
        Public B9 As Integer = KeyFunctions.B90
        Public B0 As Integer = KeyFunctions.empty
        Public timeout As Integer = 2000
        Public macros As String = ""

        Sub New()
            Pronto.FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub

        Friend Function GetKey(ByVal index As Integer) As Integer
            Select Case index
                Case 0 : Return B1
                Case 1 : Return B2
                Case 2 : Return B3
                Case 3 : Return B4
                Case 4 : Return B5
                Case 5 : Return B6
                Case 6 : Return B7
                Case 7 : Return B8
                Case 8 : Return B9
                Case Else : Return B0
            End Select
        End Function

        Friend Sub SetKey(ByVal index As Integer, ByVal value As Integer)
            Select Case index
                Case 0 : B1 = value
                Case 1 : B2 = value
                Case 2 : B3 = value
                Case 3 : B4 = value
                Case 4 : B5 = value
                Case 5 : B6 = value
                Case 6 : B7 = value
                Case 7 : B8 = value
                Case 8 : B9 = value
                Case Else : B0 = value
            End Select
        End Sub
    End Class
    Friend Shared settings As New KeyboardOneHand_Settings

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' The key functions being edited, indexed like LB_Key (B1..B9, B0).
    ''' </summary>
    Private EditedKeys(9) As Integer
    Private FillingControls As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        For Each k As String In New String() {"B1", "B2", "B3", "B4", "B5", "B6", "B7", "B8", "B9", "B0"}
            LB_Key.Items.Add(k)
        Next
        ' The item order must match KeyFunctions.
        For Each f As String In [Enum].GetNames(GetType(KeyFunctions))
            LB_Function.Items.Add(f)
        Next
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Friend Overloads Sub Show()
        For i As Integer = 0 To 9
            EditedKeys(i) = settings.GetKey(i)
        Next
        TB_Timeout.Text = settings.timeout.ToString
        TB_Macros.Text = settings.macros
        MyBase.Show()
        LB_Key.SelectedIndex = 0
        ShowKeyFunction()
        FormReader.SetInitialFocus(LB_Key)
    End Sub

    Private Sub ShowKeyFunction()
        If LB_Key.SelectedIndex < 0 Then Exit Sub
        FillingControls = True
        LB_Function.SelectedIndex = EditedKeys(LB_Key.SelectedIndex)
        FillingControls = False
    End Sub

    Private Sub LB_Key_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Key.SelectedIndexChanged
        ShowKeyFunction()
    End Sub

    Private Sub LB_Function_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Function.SelectedIndexChanged
        If FillingControls OrElse LB_Key.SelectedIndex < 0 OrElse LB_Function.SelectedIndex < 0 Then Exit Sub
        EditedKeys(LB_Key.SelectedIndex) = LB_Function.SelectedIndex
    End Sub

    ''' <summary>
    ''' The timeout must lie between 500 and 5000 ms; otherwise nothing is stored.
    ''' </summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim timeout As Integer
        If Not Integer.TryParse(TB_Timeout.Text.Trim, timeout) OrElse timeout < 500 OrElse timeout > 5000 Then
            TB_Timeout.Focus()
            MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", "500").Replace("_MAX_", "5000"), MsgBox.enMessageType.error)
            Exit Sub
        End If
        For i As Integer = 0 To 9
            settings.SetKey(i, EditedKeys(i))
        Next
        settings.timeout = timeout
        settings.macros = TB_Macros.Text.Trim
        Pronto.FormReader.WriteUserData(settings, "Pronto.xml", "")
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

End Class
