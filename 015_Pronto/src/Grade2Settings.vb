''' <summary>
''' Dialog for contracted-braille (grade 2) settings: it picks a translator from
''' clsGrade2Translator.AvailableTranslators and sets the master computer-braille switch and the
''' type/read-contracted flags. Show loads the current settings into the controls. Selection and
''' checkbox events update MyActualTranslator and re-run UpdateControls to enable or disable
''' controls. OK writes the values back and persists them, and Cancel discards them. Because the
''' form is shown non-modally, callers learn the outcome through the done event rather than a return
''' value.
''' </summary>
Friend Class Grade2Settings

Private WithEvents FormReader As FormReader

''' <summary>
''' Holds the translator chosen in the list, or Nothing. OK saves it and UpdateControls reads its
''' capabilities.
''' </summary>
Private MyActualTranslator As GradeTwo
Private BrailleFileTranslator As BrailleCoding.BrailleCodeObject
Private TB As clsRichEdit_SR

''' <summary>
''' Raised after the form hides, with OK or Cancel, since the shadowed Show returns before the user
''' decides.
''' </summary>
Public Event done(ByVal result As DialogResult)

Public Sub New()
    MyBase.New()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()

    'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    MyNew()
End Sub

Private Sub MyNew()
    FormReader = New FormReader(Me, False)

    With FormReader
        .LocalizeControls("Editor.xml", Nothing)
        .SetDefaultButton(BT_OK)
        .SetCancelButton(BT_Cancel)
    End With
End Sub

''' <summary>
''' Reloads every control from the stored settings on each call, so edits from a cancelled earlier
''' session never reappear.
''' </summary>
Public Shadows Sub Show(ByVal TB As clsRichEdit_SR)
    Me.TB = TB
    CB_MasterswitchComputerbraille.Checked = Braille.BrailleSettings.MasterswitchComputerbraille
    CB_TypeInGrade2.Checked = EditorSettings.TypeContracted
    CB_ReadInGrade2.Checked = EditorSettings.ReadContracted

    LB_Translator.SuspendLayout()
    LB_Translator.Items.Clear()
    If clsGrade2Translator.AvailableTranslators.Count > 0 Then
        Dim translator As GradeTwo
        For Each translator In clsGrade2Translator.AvailableTranslators
            LB_Translator.Items.Add(translator)
        Next
    Else
        ' A placeholder string keeps the list non-empty so index 0 can be selected. It matches
        ' neither translator type, so the contracted options stay disabled.
        LB_Translator.Items.Add("No translators avaliable")
    End If
    If clsGrade2Translator.ActualTranslator Is Nothing Then
        ' Setting the selection fires LB_Translator_SelectedIndexChanged, which fills
        ' MyActualTranslator before UpdateControls runs below.
        LB_Translator.SelectedIndex = 0
    Else
        Try
            LB_Translator.SelectedItem = clsGrade2Translator.ActualTranslator
        Catch ex As Exception
            ' Falls back to the first entry if assigning the saved translator throws.
            LB_Translator.SelectedIndex = 0
        End Try
    End If
    LB_Translator.ResumeLayout()
    UpdateControls()
    MyBase.Show()
    FormReader.SetInitialFocus(CB_MasterswitchComputerbraille)
End Sub

''' <summary>
''' Example: with the master switch off and a translator that can contract but not decontract,
''' "read" is enabled and "type" is disabled.
''' </summary>
Private Sub UpdateControls()
    If CB_MasterswitchComputerbraille.Checked Then
        LB_Translator.Enabled = False
        CB_ReadInGrade2.Enabled = False
        CB_TypeInGrade2.Enabled = False
    Else
        LB_Translator.Enabled = True
        If MyActualTranslator Is Nothing Then
            CB_TypeInGrade2.Enabled = False
            CB_ReadInGrade2.Enabled = False
        Else
            CB_TypeInGrade2.Enabled = MyActualTranslator.canDecontract
            CB_ReadInGrade2.Enabled = MyActualTranslator.canContract
        End If
    End If
End Sub

Private Sub BtSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
    DoSaveClick()
End Sub

Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
    DoCancelClick()
End Sub

Private Sub LB_Translator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Translator.SelectedIndexChanged
    Dim translator As Object = LB_Translator.SelectedItem
    MyActualTranslator = Nothing
    BrailleFileTranslator = Nothing
    ' The match is on the exact runtime type name, so only an object whose type is named GradeTwo
    ' is accepted here.
    If translator IsNot Nothing AndAlso translator.GetType.Name = "GradeTwo" Then
        MyActualTranslator = CType(translator, GradeTwo)
    ElseIf TypeOf translator Is BrailleCoding.BrailleCodeObject Then
        BrailleFileTranslator = CType(translator, BrailleCoding.BrailleCodeObject)
    End If
    UpdateControls()
End Sub

Private Sub CB_MasterswitchComputerbraille_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_MasterswitchComputerbraille.CheckedChanged
    UpdateControls()

End Sub
''' <summary>
''' The checkbox values are saved even when those checkboxes are disabled. Translator is stored by
''' name, or as an empty string when none is selected.
''' </summary>
Private Sub DoSaveClick()

    clsGrade2Translator.ActualTranslator = MyActualTranslator
    EditorSettings.TypeContracted = CB_TypeInGrade2.Checked
    EditorSettings.ReadContracted = CB_ReadInGrade2.Checked
    If MyActualTranslator Is Nothing Then
        EditorSettings.Translator = ""
    Else
        EditorSettings.Translator = MyActualTranslator.Name
    End If
    EditorSettings.save()
    ' Braille user data is saved and the menu refreshed only when the master switch actually
    ' changed.
    If CB_MasterswitchComputerbraille.Checked <> Braille.BrailleSettings.MasterswitchComputerbraille Then
        Braille.BrailleSettings.MasterswitchComputerbraille = CB_MasterswitchComputerbraille.Checked
        Braille.SaveUserData()
        ProntoMenu.updateVisibility()
    End If
    Editor.SuppressEditorMessage = True
    Me.Hide()
    RaiseEvent done(DialogResult.OK)
End Sub

Private Sub DoCancelClick()
    Editor.SuppressEditorMessage = True
    Me.Hide()
    RaiseEvent done(DialogResult.Cancel)

End Sub

End Class
