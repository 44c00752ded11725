''' <summary>
''' Dialog for two editor options: the input mode, kept as a list position, and protection of files
''' opened via the file manager. Show copies the stored values into the controls, OK writes them
''' back and saves, and Cancel only hides the form.
''' </summary>
Public Class MiscSettings

Private WithEvents FormReader As FormReader

Public Sub New()
    MyBase.new()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
    MyNEw()
End Sub

Private Sub MyNEw()
    FormReader = New FormReader(Me, True)
    With FormReader
        .localizeControls("Editor.xml", Nothing)
        .setDefaultButton(BT_OK)
        .setCancelButton(BT_Cancel)
    End With

End Sub

Public Shadows Sub Show()
    ' The list position is the stored InputMode value, so the list order must match that
    ' numbering.
    LB_InputMode.SelectedIndex = EditorSettings.InputMode
    CB_protectFilesOpenedViaFileM.Checked = EditorSettings.ProtectFilesOpenedViaFileManager
    MyBase.Show()
    FormReader.SetInitialFocus(LB_InputMode)
End Sub

Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
    DoOKClick()
End Sub

Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
    DoCancelClick()
End Sub

''' <summary>
''' Nothing is written on cancel, and the next Show reloads the stored values.
''' </summary>
Private Sub DoCancelClick()
    Editor.SuppressEditorMessage = True
    Me.Hide()
End Sub

Private Sub DoOKClick()
    ' Stores the selected position directly, the reverse of the mapping in Show.
    EditorSettings.InputMode = LB_InputMode.SelectedIndex
    EditorSettings.ProtectFilesOpenedViaFileManager = CB_protectFilesOpenedViaFileM.Checked

    EditorSettings.save()
    Editor.SuppressEditorMessage = True
    Me.Hide()
End Sub

End Class
