' Shows a dialog where the user picks a braille code from a list that a host control fills in,
' then sends the choice back to that host. Show takes the host as a controlInterface and SetupForm
' has it fill the list, checkbox and correct button. The OK, Cancel and correct buttons each hide
' the dialog and then give focus back to the host. The buttons for all codes and favourites reload
' the list by calling SetupForm again.
Imports Pronto.WindowHelper

Public Class BrailleCodePopUp

    Public Interface controlInterface

        Sub SetupBrailleCodePopup(ByVal lb As Controls.ListBox, ByVal cbAlways As CheckBox, ByVal btnCorrect As Button, ByRef viewAllCodes As Boolean)
        Sub SetSelectedBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean)
        Sub CorrectBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean)
        Sub SetFocus()
    End Interface

    Private WithEvents FormReader As FormReader

    Private interfaceToControl As controlInterface
    Private theControl As Control

    Private correctAllowed As Boolean
    Private defaultCode As Object


    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
    ''' <summary>
    ''' A Nothing argument leaves the dialog hidden. Otherwise the form is shown before the host
    ''' fills it.
    ''' </summary>
    Overloads Sub Show(ByVal theObject As Object)
        interfaceToControl = CType(theObject, controlInterface)
        If Not interfaceToControl Is Nothing Then
            MyBase.Show()
            SetupForm(False)
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' The host signals that correction is allowed by enabling BTN_CorrectCode. That state is saved
    ''' in correctAllowed and the button is disabled again until a different item is selected.
    ''' defaultCode keeps the host's preselected item for that comparison.
    ''' </summary>
    Private Sub SetupForm(ByVal viewAllCodes As Boolean)

        BTN_CorrectCode.Enabled = False
        interfaceToControl.SetupBrailleCodePopup(LB_BrailleCode, CB_UseAlways, BTN_CorrectCode, viewAllCodes)
        correctAllowed = BTN_CorrectCode.Enabled
        defaultCode = LB_BrailleCode.SelectedItem
        BTN_CorrectCode.Enabled = False
        If viewAllCodes Then
            BTN_ViewAll.Enabled = False
            ' Favourites can only be offered when at least one favourite exists.
            BTN_ViewFavourites.Enabled = (BrailleCoding.BrailleServices.Favourites.Count > 0)
        Else
            BTN_ViewAll.Enabled = True
            BTN_ViewFavourites.Enabled = False
        End If
        LB_BrailleCode.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' The checkbox state goes to the host as the permanent flag.
        interfaceToControl.SetSelectedBrailleCode(LB_BrailleCode.SelectedItem, CB_UseAlways.Checked)
        Hide()
        interfaceToControl.SetFocus()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        interfaceToControl.SetFocus()
    End Sub


    Private Sub BTN_CorrectCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_CorrectCode.Click
        interfaceToControl.CorrectBrailleCode(LB_BrailleCode.SelectedItem, CB_UseAlways.Checked)
        Hide()
        interfaceToControl.SetFocus()
    End Sub

    Private Sub BTN_ViewAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ViewAll.Click
        SetupForm(True)
    End Sub

    Private Sub BTN_ViewFavourites_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ViewFavourites.Click
        SetupForm(False)
    End Sub

    Private Sub LB_BrailleCode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_BrailleCode.SelectedIndexChanged
        Dim selectedCodeObj As Object
        selectedCodeObj = LB_BrailleCode.SelectedItem()
        ' Correct is enabled only when the host allowed it and the selection is a different object
        ' from defaultCode. The selection must also be a BrailleCodeObject that reports it is
        ' suitable for writing. Selecting the preselected item again disables it.
        If correctAllowed AndAlso Not selectedCodeObj Is Nothing AndAlso selectedCodeObj IsNot defaultCode AndAlso TypeOf selectedCodeObj Is BrailleCoding.BrailleCodeObject Then
            With CType(selectedCodeObj, BrailleCoding.BrailleCodeObject)
                BTN_CorrectCode.Enabled = .IsSuitableForWriting()
            End With
        Else
            BTN_CorrectCode.Enabled = False
        End If
    End Sub
End Class
