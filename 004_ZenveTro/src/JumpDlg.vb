' Lets the user pick a jump target in the current media, either as hours, minutes and seconds or
' as a percentage of its length. Show records the duration in seconds, then switches the visible
' inputs and the focus to the chosen mode, which btnOK_Click later reads through currentFormType,
' so Show must run before OK. On OK the input is parsed, checked and turned into a position in
' seconds that is reported through OnDialogResult, while bad input raises OnWrongValue instead.
Imports System.Windows.Forms

Public Class JumpDlg

    ''' <summary>
    ''' Target position in seconds computed by btnOK_Click; in percent mode the percentage is
    ''' converted to seconds before it is reported.
    ''' </summary>
    Dim returnValue As Integer
    Dim currentFormType As FormType
    Public Enum FormType
        TIME_JUMP = 0
        PERCENT_JUMP
    End Enum

    Private WithEvents oFR As Pronto.FormReader
    Private mediaDuration As Integer

    Public Event OnDialogResult(ByVal dialogResult As DialogResult, ByVal value As Integer)
    Public Event OnWrongValue()
    Sub New()
        InitializeComponent()
        Init()
    End Sub

    ''' <summary>
    ''' Localizes captions from MediaPlayer.xml and makes btnOK and btnCancel the form's default and
    ''' cancel buttons through the FormReader.
    ''' </summary>
    Public Sub Init()
        ' If lang is not english, localize strings in form
        oFR = New Pronto.FormReader(Me, False)
        oFR.LocalizeControls("MediaPlayer.xml", Nothing)
        ' Set OK and Cancel button
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)
    End Sub

    Public Overloads Sub Show(ByVal type As FormType, ByVal duration As Integer)
        mediaDuration = duration
        InitComp(type, duration)
        MyBase.Show()
    End Sub

    Private Sub InitComp(ByVal type As FormType, ByVal duration As Integer)
        If type = FormType.TIME_JUMP Then SelectFormType(True, duration)
        If type = FormType.PERCENT_JUMP Then SelectFormType(False, duration)
    End Sub

    Private Sub SelectFormType(ByVal val As Boolean, ByVal duration As Integer)
        lblHours.Visible = val
        lblMinutes.Visible = val
        lblSeconds.Visible = val
        Hours.Visible = val
        Minutes.Visible = val
        Seconds.Visible = val
        Percent.Visible = Not (val)
        lblPercent.Visible = Not (val)

        If val Then
            currentFormType = FormType.TIME_JUMP
            Minutes.Focus()
            ' Only units the media can reach are enabled: a duration of 90 enables Minutes but not
            ' Hours, while 4000 enables both and leaves focus on Hours.
            If duration > 60 Then
                Minutes.Enabled = True
                Minutes.Focus()
            Else
                Minutes.Enabled = False
            End If
            If duration > 3600 Then
                Hours.Enabled = True
                Hours.Focus()
            Else
                Hours.Enabled = False
            End If
        Else
            currentFormType = FormType.PERCENT_JUMP
            Percent.Focus()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Starts as OK; each failure path that hides the form replaces it with Abort.
        DialogResult = DialogResult.OK
        Select Case currentFormType
            Case FormType.TIME_JUMP
                Dim nHour, nMin, nSec As Integer
                Try
                    nHour = Integer.Parse(Hours.Text)
                    nMin = Integer.Parse(Minutes.Text)
                    nSec = Integer.Parse(Seconds.Text)
                Catch ex As Exception
                    RaiseEvent OnWrongValue()
                    DialogResult = DialogResult.Abort
                    Hide()
                    Exit Sub
                End Try

                ' These two checks return without hiding, so the dialog stays open with the
                ' entered values for another try.
                If nMin > 59 Then
                    RaiseEvent OnWrongValue()
                    Exit Sub

                End If

                If nSec > 59 Then
                    RaiseEvent OnWrongValue()
                    Exit Sub
                End If

                ' For example 1:02:05 gives 3725 seconds, which is rejected when it exceeds
                ' mediaDuration or is negative.
                returnValue = nHour * 3600 + nMin * 60 + nSec
                If returnValue < 0 Or returnValue > mediaDuration Then
                    RaiseEvent OnWrongValue()
                    DialogResult = DialogResult.Abort
                    Hide()
                    Exit Sub
                End If

            Case FormType.PERCENT_JUMP
                Try
                    returnValue = Integer.Parse(Percent.Text)
                Catch ex As Exception
                    RaiseEvent OnWrongValue()
                    DialogResult = DialogResult.Abort
                    Hide()
                    Exit Sub
                End Try
                If returnValue < 0 Or returnValue > 100 Then
                    RaiseEvent OnWrongValue()
                    DialogResult = DialogResult.Abort
                    Hide()
                    Exit Sub
                Else
                    ' The division is floating point and CInt rounds half to even: a duration of
                    ' 250 at 25 percent gives 62.5, which becomes 62.
                    returnValue = CInt(mediaDuration * returnValue / 100)
                End If
        End Select
        ' Reached only after valid input, so listeners always get a position in seconds.
        RaiseEvent OnDialogResult(System.Windows.Forms.DialogResult.OK, returnValue)
        Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Hide()
    End Sub
End Class
