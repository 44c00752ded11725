' Lets the user edit an I/O profile on a working copy and report the result. Show keeps the
' caller's profile and works on a clone of it, or on a newly created current profile when none is
' given. It then localizes the controls and fills them through Init. The voice buttons copy live
' speaker settings into the working copy. OK validates the input and writes it back through
' ReadControls, then raises On_ProfileChanged with the original and the edited profile before
' hiding; Cancel only hides.
Option Explicit On
Option Strict Off

Imports ProntoLib
Imports System.Windows.Forms
Imports Pronto.StandardDialogs

Friend Class IOProfileEdit
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in MyNew and used for default/cancel buttons, localization and initial focus.
    ''' </summary>
    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Handed unchanged to On_ProfileChanged so the receiver knows which profile was edited; it
    ''' stays Nothing when Show received Nothing.
    ''' </summary>
    Private OrigProfile As IOProfiles.clsIOProfileSettings = Nothing ' Das Original-Profil
    ''' <summary>
    ''' Working copy that every button and ReadControls write into; the original is not touched by
    ''' this form.
    ''' </summary>
    Private NewProfile As IOProfiles.clsIOProfileSettings = Nothing  ' Das geänderte Profil

    ''' <summary>
    ''' Set True while Show refills the controls and reset to False once they are filled.
    ''' </summary>
    Private Flag_SuppressIndexChangedEvent As Boolean = False

    ''' <summary>
    ''' Raised only from OK after ReadControls succeeded; oldProfile is Nothing when the form was
    ''' opened without a profile.
    ''' </summary>
    Public Event On_ProfileChanged(ByVal oldProfile As IOProfiles.clsIOProfileSettings, ByVal newProfile As IOProfiles.clsIOProfileSettings)

    Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub
    ''' <summary>
    ''' Must run after InitializeComponent because it references BT_OK and BT_Cancel.
    ''' </summary>
    Private Sub MyNew()

        Me.FormReader = New FormReader(Me, True)
        FormReader.SetDefaultButton(Me.BT_OK)
        FormReader.SetCancelButton(Me.BT_Cancel)

    End Sub

    '*******************************************************************
    ' DIE PUBLIC-FUNKTIONEN
    '*******************************************************************
    '------------------------------------------------------------------
    ' Zeigt das Formular an
    '------------------------------------------------------------------
    Friend Overloads Sub Show(ByVal profile As IOProfiles.clsIOProfileSettings)

        OrigProfile = profile
        If profile Is Nothing Then
            NewProfile = IOProfiles.clsIOProfileSettings.CreateCurrentProfile
        Else
            ' Cloning means Cancel simply discards the edits, since OrigProfile is never written.
            NewProfile = profile.clone()
        End If
        Flag_SuppressIndexChangedEvent = True

        ' Cleared before Init refills them so that showing the same form instance again does not
        ' duplicate entries.
        LB_InputTable.Items.Clear()
        LB_OutputTable.Items.Clear()
        LB_KeyboardLayout.Items.Clear()

        'Übersetzen aller Meldungen
        Me.FormReader.LocalizeControls("MainMenu.xml", Nothing)

        ' Form anzeigen:
        MyBase.Show()
        ' Werte eintragen
        Init()

        FormReader.SetInitialFocus(TB_Name)

        Flag_SuppressIndexChangedEvent = False

    End Sub

    '------------------------------------------------------------------
    ' Sprachausgabe-Einstellungen ändern
    '------------------------------------------------------------------
    Private Sub BT_EditSystemVoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BT_EditSystemVoice.Click
        ' Only opens the live speaker's settings; the profile changes only when the matching Use
        ' button copies them.
        Audio.SpeakerSystem.ShowSettings()
    End Sub
    Private Sub BT_EditReadingVoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BT_EditReadingVoice.Click
        Audio.SpeakerContent.ShowSettings()
    End Sub
    '------------------------------------------------------------------
    ' Einfach nur die entsprechenden Einstellungen übernehmen
    '------------------------------------------------------------------
    Private Sub BT_UseSystemVoiceSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BT_UseSystemVoiceSettings.Click
        ' Cloned so that later changes to the live speaker settings do not alter the stored
        ' profile.
        NewProfile.SystemVoiceSett = Audio.SpeakerSystem.GetSettings.clone
        TB_SystemVoice.Text = GetSpeakerSettingsText(NewProfile.SystemVoiceSett)
        TB_SystemVoice.Focus()
    End Sub
    Private Sub BT_UseReadingVoiceSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BT_UseReadingVoiceSettings.Click
        NewProfile.ReadingVoiceSett = Audio.SpeakerContent.GetSettings.clone
        TB_ReadingVoice.Text = GetSpeakerSettingsText(NewProfile.ReadingVoiceSett)
        TB_ReadingVoice.Focus()
    End Sub

    '------------------------------------------------------------------
    ' OK-Button: Einstellungen zuordnen
    '------------------------------------------------------------------
    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        ' # Eingabe prüfen
        If ReadControls(NewProfile) = False Then Exit Sub

        ' # Event auslösen
        RaiseEvent On_ProfileChanged(OrigProfile, NewProfile)

        ' Hidden rather than closed, which keeps the instance usable for another Show call.
        Me.Hide()
    End Sub

    '------------------------------------------------------------------
    ' Cancel-Button: Formular ausblenden
    '------------------------------------------------------------------
    Private Sub Bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click

        Me.Hide()
    End Sub

    '*******************************************************************
    ' DIE PRIVATEN FUNKTIONEN
    '*******************************************************************

    '------------------------------------------------------------------
    ' Zeigt die Werte des Profils im Form an
    '------------------------------------------------------------------
    Private Sub Init()

        With NewProfile
            TB_Name.Text = .ProfileName
            TB_Number.Text = .Number.ToString
            TB_SystemVoice.Text = GetSpeakerSettingsText(.SystemVoiceSett)
            TB_ReadingVoice.Text = GetSpeakerSettingsText(.ReadingVoiceSett)
            BrailleTables.FillListbox(LB_InputTable, True, .BrailleTableB2U)
            BrailleTables.FillListbox(LB_OutputTable, False, .BrailleTableU2B)
            LB_KeyboardLayout.Items.Clear()
            Dim KL As KeyboardLayout
            ' Adds every known layout and selects the one whose name matches the profile
            ' case-insensitively; with no match nothing is selected and ReadControls keeps the
            ' profile's layout.
            For Each KL In ProntoLib.Keyboard.Layouts
                LB_KeyboardLayout.Items.Add(KL)
                If KL.Name.ToLower = .KeyboardLayout.ToLower Then
                    Try
                        LB_KeyboardLayout.SelectedItem = KL
                    Catch ex As Exception

                    End Try
                End If
            Next

        End With
    End Sub

    '------------------------------------------------------------------
    ' Gibt den zugeordneten Text für den SpeakerSettings-String zurück.
    '------------------------------------------------------------------
    Private Function GetSpeakerSettingsText(ByVal sett As Audio.clsSpeaker.clsSettings) As String

        Dim txt As String = ""
        ' Verbosity and NumberOption serve as indexes into the speaker-settings list boxes, so
        ' they must lie inside those lists' ranges or the indexer throws.
        Dim Verbosity As String = CStr(ProntoMenu.SpeakerSettings.LB_Verbosity.Items(sett.Verbosity))
        Dim Numeric As String = CStr(ProntoMenu.SpeakerSettings.LB_NumberOption.Items(sett.NumberOption))
        ' Expects five comma-separated region names, used in the fixed order below.
        Dim Regions() As String = IOProfiles.strings.LanguageRegions_Arabic_Greek_Hebrew_Russian_Western.Split(","c)

        If sett.AutoVoiceSel Then
            Dim Voices() As String = sett.AutoVoices.Split(","c)
            ' Element 0 of AutoVoices leads the text, and elements 1 to 5 are paired with regions
            ' in a fixed order. If AutoVoices has, say, three entries, Voices(4) fails at once and
            ' the text ends after "Numeric, ".
            txt = Voices(0) & ", " & Verbosity & ", " & Numeric & ", "
            Try
                txt &= Regions(0) & ":" & Voices(4) & ", "
                txt &= Regions(1) & ":" & Voices(2) & ", "
                txt &= Regions(2) & ":" & Voices(5) & ", "
                txt &= Regions(3) & ":" & Voices(3) & ", "
                txt &= Regions(4) & ":" & Voices(1)
            Catch ex As Exception

            End Try
        Else
            ' Without automatic voice selection only the single voice, verbosity and number option
            ' are shown.
            txt = sett.SingleVoice & ", " & Verbosity & ", " & Numeric
        End If
        Return txt
    End Function
    '------------------------------------------------------------------
    ' Überträgt die Eingaben in das übergebene Profil.
    ' Gibt False zurück bei Fehleingabe.
    '------------------------------------------------------------------

    Private Function ReadControls(ByVal p As IOProfiles.clsIOProfileSettings) As Boolean

        ' # Name
        If Me.TB_Name.Text.Trim = "" Then
            Me.TB_Name.Focus()
            MsgBox.ShowMessage(Strings.General.Msg_InvalidInput, MsgBox.enMessageType.error)
            Return False
        End If

        ' # Number
        Dim n As Integer = 0
        ' Unparsable text leaves n at 0, which the range check then rejects.
        Try
            n = Integer.Parse(Me.TB_Number.Text.Trim)
        Catch ex As Exception

        End Try
        ' Accepts 1 to 8. For "9", the message template gets _MIN_ replaced by 1 and _MAX_ by 8.
        If n < 1 Or n > 8 Then
            Me.TB_Number.Focus()
            Dim txt As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            txt = txt.Replace("_MIN_", "1").Replace("_MAX_", "8")
            MsgBox.ShowMessage(txt, MsgBox.enMessageType.error)
            Return False
        End If

        ' Fields are written only after both checks pass, so a rejected input leaves p unchanged.
        p.ProfileName = Me.TB_Name.Text.Trim
        p.Number = n
        ' A list without a selection keeps the profile's existing value.
        If LB_InputTable.SelectedIndex >= 0 Then _
          p.BrailleTableB2U = CStr(LB_InputTable.SelectedItem)
        If LB_OutputTable.SelectedIndex >= 0 Then _
          p.BrailleTableU2B = CStr(LB_OutputTable.SelectedItem)
        If LB_KeyboardLayout.SelectedIndex >= 0 Then _
          p.KeyboardLayout = CType(LB_KeyboardLayout.SelectedItem, KeyboardLayout).Name
        Return True
    End Function

End Class
