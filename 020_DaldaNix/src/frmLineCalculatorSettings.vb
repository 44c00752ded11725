' A settings dialog for the line calculator: it edits the number of decimal places, a
' speak-result-only flag and a comma-instead-of-point flag. A caller first passes the current
' settings to Init_frmLineCalculatorSettings, which fills the controls and focuses the decimals
' box. OK reads the controls into a new struct, raises Event_Setting_ValueChanged with it and
' hides the form. Cancel only hides the form. Both flags travel as integers, 1 for on and 0 for
' off, and every handler swallows its exceptions.
Imports Pronto
Public Class frmLineCalculatorSettings

    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Raised only from OnOK, always carrying all three values read from the controls, whether or
    ''' not the user changed them.
    ''' </summary>
    Public Event Event_Setting_ValueChanged(ByVal structLineCalculatorSettings As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

#Region "New Allgemein  kopiereMich"
    Private Sub MyNew()
        Me.FormReader = New Pronto.FormReader(Me, False)
        With Me.FormReader
            ' Control texts come from LineCalculator.XML, the same file whose presence Loader
            ' checks before creating the calculator form.
            .LocalizeControls("LineCalculator.XML", Nothing)
            .SetDefaultButton(OKButton)
            .SetCancelButton(CancelButton)
        End With
    End Sub

#End Region

#Region "Init_MusterForm  kopiereMich"
    ''' <summary>
    ''' Call this before showing the dialog; any exception is swallowed, so the focus step can be
    ''' skipped without notice.
    ''' </summary>
    Public Sub Init_frmLineCalculatorSettings(ByVal structLineCalculatorSettings As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT)
        'steuert form


        Try
            Me.Init_Values(structLineCalculatorSettings)
            Me.PostDecimalPositionsTextBox.Focus()

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Init_Values"
    Private Sub Init_Values(ByVal structLineCalculatorSettings As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT)
        'steuert form


        Try
            Me.PostDecimalPositionsTextBox.Text = structLineCalculatorSettings.intPostDecimalPositions.ToString

            ' Only the exact value 1 ticks the box; 0, 2 or any other value clears it.
            If structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 1 Then
                Me.SpeakResultOnlyCheckBox.Checked = True
            Else
                Me.SpeakResultOnlyCheckBox.Checked = False
            End If

            If structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 1 Then
                Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Checked = True
            Else
                Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Checked = False

            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "EventHandler"
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        'steuert form
        Try
            Me.OnOK()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        'steuert form
        Try
            Me.OnCancel()

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "OnOk"
    Private Sub OnOK()
        'steuert form

        Try
            ' A fresh struct is filled, so nothing from the struct given to Init is carried over,
            ' and any field that GetFormComponentData does not set keeps its default value.
            Dim structLineCalculatorSettings As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT = New clsLineCalculator.SETTING_LINECALCULATOR_STRUCT
            Me.GetFormComponentData(structLineCalculatorSettings)

            ' The event is raised before Hide, so handlers run while the dialog is still visible.
            RaiseEvent Event_Setting_ValueChanged(structLineCalculatorSettings)

            ' Hide rather than Close keeps the instance and its controls, so the same dialog can
            ' be initialised and shown again.
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "OnCancel"
    Private Sub OnCancel()
        'steuert form

        Try
            ' No event is raised, so subscribers keep their old settings; edits stay in the
            ' controls until the next Init_Values overwrites them.
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "GetFormComponentData"
    Private Sub GetFormComponentData(ByRef structLineCalculatorSettings As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT)
        'steuert form

        Try
            Try
                ' CInt rounds half to even, so "2.5" gives 2 and "3.5" gives 4; empty or
                ' non-numeric text throws and lands in the fallback below.
                structLineCalculatorSettings.intPostDecimalPositions = CInt(Me.PostDecimalPositionsTextBox.Text)
                ' Negative input is clamped, so "-3" becomes 0; there is no upper bound.
                If structLineCalculatorSettings.intPostDecimalPositions < 0 Then structLineCalculatorSettings.intPostDecimalPositions = 0
                If Me.SpeakResultOnlyCheckBox.Checked = True Then
                    structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 1
                Else
                    structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 0
                End If

                If Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Checked = True Then
                    structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 1
                Else
                    structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 0
                End If
            Catch ex As Exception
                ' After a failed parse the dialog falls back to 8 decimals. Both checkbox
                ' choices are still taken from the form.
                structLineCalculatorSettings.intPostDecimalPositions = 8
                ' The checkboxes are read again here because a failed CInt skips the assignments
                ' above.
                If Me.SpeakResultOnlyCheckBox.Checked Then structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 1 Else structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 0
                If Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Checked Then structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 1 Else structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 0

            End Try
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "EventHandler"
    ''' <summary>
    ''' The menu items only move focus to the matching control; they change no value.
    ''' </summary>
    Private Sub MI_PostDecimalPositions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_PostDecimalPositions.Click
        'steuert form


        Try
            Me.PostDecimalPositionsTextBox.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MI_CommaInPlaceOfPointForPostDecimalPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_CommaInPlaceOfPointForPostDecimalPosition.Click

        Try


            Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MI_SpeakResultOnlyCheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SpeakResultOnlyCheckBox.Click
        'steuert form

        Try
            Me.SpeakResultOnlyCheckBox.Focus()
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "Focus"
    ''' <summary>
    ''' Each focus helper moves focus to one control and swallows any exception.
    ''' </summary>
    Private Sub FocusOnPostDecimalPositionsTextBox()
        'steuert form

        Try


            Me.PostDecimalPositionsTextBox.Focus()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub FocusOnSpeakResultOnlyCheckBox()
        'steuert form

        Try


            Me.SpeakResultOnlyCheckBox.Focus()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub FocusOnCommaInPlaceOfPointAsPostDecimalPositionCheckBox()
        'steuert form

        Try


            Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Focus()
        Catch ex As Exception
        End Try
    End Sub

#End Region
End Class
