Imports System.IO
Imports Pronto.StandardDialogs

''' <summary>
''' Up to eight input/output profiles. A profile holds the settings of the system voice and the
''' reading voice, the braille input and output tables and the keyboard layout; using a profile
''' (from this list, with a braille key plus S1 or with F1..F8) makes them the current settings.
''' Profiles are kept in Pronto.xml, one section per number (IOProfile_1 .. IOProfile_8, with
''' the voices in IOProfile_N_SystemVoice and IOProfile_N_ReadingVoice).
''' </summary>
Friend Class IOProfiles

    Friend Const MaxProfiles As Integer = 8
    Private Const XmlFile As String = "Pronto.xml"

    Friend Class IOProfiles_Strings
        ''' <summary>
        ''' IOProfileEdit splits this on commas and needs the five regions in this order.
        ''' </summary>
        Public LanguageRegions_Arabic_Greek_Hebrew_Russian_Western As String = "Arabic,Greek,Hebrew,Russian,Western"
        Public Msg_ProfileNotDefined_X_ As String = "profile _X_ is not defined"
        Public Msg_ProfileActivated_X_ As String = "profile _X_ activated"
        Sub New(ByVal xmlfile As String)
            Pronto.FormReader.LocalizeStrings_Shared(Me, xmlfile, "IOProfiles_Strings", Nothing)
        End Sub
    End Class
    Friend Shared strings As New IOProfiles_Strings("MainMenu.xml")

    ''' <summary>
    ''' One profile. Only the public String, Integer and Boolean fields go to Pronto.xml directly;
    ''' the two voice settings are stored in their own sections.
    ''' </summary>
    Friend Class clsIOProfileSettings
        Public ProfileName As String = ""
        Public Number As Integer = 0
        Public BrailleTableB2U As String = ""
        Public BrailleTableU2B As String = ""
        Public KeyboardLayout As String = ""
        Friend SystemVoiceSett As New Audio.clsSpeaker.clsSettings
        Friend ReadingVoiceSett As New Audio.clsSpeaker.clsSettings

        Public Function clone() As clsIOProfileSettings
            Dim p As clsIOProfileSettings = CType(MemberwiseClone(), clsIOProfileSettings)
            p.SystemVoiceSett = SystemVoiceSett.clone
            p.ReadingVoiceSett = ReadingVoiceSett.clone
            Return p
        End Function

        ''' <summary>
        ''' A profile of the settings in use now, numbered with the first free number (1 if all
        ''' are taken) and without a name.
        ''' </summary>
        Friend Shared Function CreateCurrentProfile() As clsIOProfileSettings
            Dim p As New clsIOProfileSettings
            p.SystemVoiceSett = Audio.SpeakerSystem.GetSettings.clone
            p.ReadingVoiceSett = Audio.SpeakerContent.GetSettings.clone
            p.BrailleTableB2U = Braille.BrailleSettings.BrailleTableB2U
            p.BrailleTableU2B = Braille.BrailleSettings.BrailleTableU2B
            p.KeyboardLayout = Keyboard.settings.Layout
            p.Number = 1
            For n As Integer = 1 To MaxProfiles
                If Find(n) Is Nothing Then p.Number = n : Exit For
            Next
            Return p
        End Function

        Public Overrides Function ToString() As String
            Return Number.ToString & " " & ProfileName
        End Function

        Friend Sub Save()
            Dim section As String = "IOProfile_" & Number.ToString
            Pronto.FormReader.WriteUserData(Me, XmlFile, section)
            Pronto.FormReader.WriteUserData(SystemVoiceSett, XmlFile, section & "_SystemVoice")
            Pronto.FormReader.WriteUserData(ReadingVoiceSett, XmlFile, section & "_ReadingVoice")
        End Sub

        ''' <summary>
        ''' Reads profile n; Nothing when it was never stored.
        ''' </summary>
        Friend Shared Function Load(ByVal n As Integer) As clsIOProfileSettings
            Dim section As String = "IOProfile_" & n.ToString
            If Pronto.FormReader.ReadUserData(XmlFile, section, "ProfileName", "") = "" Then Return Nothing
            Dim p As New clsIOProfileSettings
            Pronto.FormReader.ReadUserData(p, XmlFile, section)
            Pronto.FormReader.ReadUserData(p.SystemVoiceSett, XmlFile, section & "_SystemVoice")
            Pronto.FormReader.ReadUserData(p.ReadingVoiceSett, XmlFile, section & "_ReadingVoice")
            p.Number = n
            Return p
        End Function

        Friend Shared Sub Delete(ByVal n As Integer)
            Dim section As String = "IOProfile_" & n.ToString
            Pronto.FormReader.RemoveUserDataSection(XmlFile, section)
            Pronto.FormReader.RemoveUserDataSection(XmlFile, section & "_SystemVoice")
            Pronto.FormReader.RemoveUserDataSection(XmlFile, section & "_ReadingVoice")
        End Sub
    End Class

    ''' <summary>
    ''' The stored profiles, ordered by number.
    ''' </summary>
    Private Shared Profiles As New List(Of clsIOProfileSettings)

    Private Shared Function Find(ByVal n As Integer) As clsIOProfileSettings
        For Each p As clsIOProfileSettings In Profiles
            If p.Number = n Then Return p
        Next
        Return Nothing
    End Function

    Private WithEvents FormReader As FormReader
    Private WithEvents EditForm As IOProfileEdit

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetCancelButton(BT_Cancel)
        End With
        Profiles.Clear()
        For n As Integer = 1 To MaxProfiles
            Dim p As clsIOProfileSettings = clsIOProfileSettings.Load(n)
            If p IsNot Nothing Then Profiles.Add(p)
        Next
        EditForm = New IOProfileEdit
    End Sub

    Friend Overloads Sub Show()
        FillList(Nothing)
        MyBase.Show()
        FormReader.SetInitialFocus(LB_Profiles)
    End Sub

    Private Sub FillList(ByVal selected As clsIOProfileSettings)
        LB_Profiles.Items.Clear()
        For Each p As clsIOProfileSettings In Profiles
            LB_Profiles.Items.Add(p)
        Next
        If selected IsNot Nothing Then
            LB_Profiles.SelectedItem = selected
        ElseIf LB_Profiles.Items.Count > 0 Then
            LB_Profiles.SelectedIndex = 0
        End If
        Dim any As Boolean = LB_Profiles.Items.Count > 0
        BT_Use.Enabled = any
        BT_Edit.Enabled = any
        BT_Delete.Enabled = any
    End Sub

    ''' <summary>
    ''' Makes profile n (1..8) the current settings: both voices, both braille tables and the
    ''' keyboard layout, each stored where its own settings dialog stores it. An undefined number
    ''' only gives an error beep and a message.
    ''' </summary>
    Friend Sub UseProfile(ByVal n As Integer)
        Dim p As clsIOProfileSettings = Find(n)
        If p Is Nothing Then
            Audio.beep(Audio.enBeep.err)
            MsgBox.ShowMessage(strings.Msg_ProfileNotDefined_X_.Replace("_X_", n.ToString), MsgBox.enMessageType.error)
            Exit Sub
        End If
        ApplyVoice(Audio.SpeakerSystem, p.SystemVoiceSett)
        ApplyVoice(Audio.SpeakerContent, p.ReadingVoiceSett)
        If p.BrailleTableB2U <> "" AndAlso File.Exists(Pronto.Strings.Pathes.Braille & "\" & p.BrailleTableB2U) Then Braille.BrailleSettings.BrailleTableB2U = p.BrailleTableB2U
        If p.BrailleTableU2B <> "" AndAlso File.Exists(Pronto.Strings.Pathes.Braille & "\" & p.BrailleTableU2B) Then Braille.BrailleSettings.BrailleTableU2B = p.BrailleTableU2B
        Braille.SaveUserData()
        Braille.UpdateTables(True)
        Pronto.FormReader.UpdateMenuShortcuts()
        If p.KeyboardLayout <> "" AndAlso Keyboard.SetKeyboardLayout(p.KeyboardLayout) Then
            Keyboard.settings.Layout = p.KeyboardLayout
            Pronto.FormReader.WriteUserData(Keyboard.settings, "Pronto.xml", "")
        End If
        MsgBox.ShowMessage(strings.Msg_ProfileActivated_X_.Replace("_X_", p.ToString), MsgBox.enMessageType.hint)
    End Sub

    ''' <summary>
    ''' Voices named in the settings that are missing or unlicensed leave the speaker's current
    ''' voice in place.
    ''' </summary>
    Private Shared Sub ApplyVoice(ByVal sp As Audio.clsSpeaker, ByVal sett As Audio.clsSpeaker.clsSettings)
        sp.settings = sett.clone
        sp.SetParserControlData()
        sp.SetVoices(sp.GetSingleVoice)
        Audio.clsSpeaker.common.KillUnusedVoices()
        Audio.clsSpeaker.common.ActivateUsedVoices()
        sp.SaveSettings()
    End Sub

    Private Sub BT_Use_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Use.Click
        Dim p As clsIOProfileSettings = TryCast(LB_Profiles.SelectedItem, clsIOProfileSettings)
        If p Is Nothing Then Exit Sub
        Hide()
        UseProfile(p.Number)
    End Sub

    Private Sub BT_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_New.Click
        EditForm.Show(CType(Nothing, clsIOProfileSettings))
    End Sub

    Private Sub BT_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Edit.Click
        Dim p As clsIOProfileSettings = TryCast(LB_Profiles.SelectedItem, clsIOProfileSettings)
        If p IsNot Nothing Then EditForm.Show(p)
    End Sub

    Private Sub BT_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Delete.Click
        Dim p As clsIOProfileSettings = TryCast(LB_Profiles.SelectedItem, clsIOProfileSettings)
        If p Is Nothing Then Exit Sub
        Profiles.Remove(p)
        clsIOProfileSettings.Delete(p.Number)
        FillList(Nothing)
        LB_Profiles.Focus()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

    ''' <summary>
    ''' A profile is stored under its number: an edited profile whose number changed leaves its old
    ''' number, and a profile that already had the new number is replaced.
    ''' </summary>
    Private Sub EditForm_On_ProfileChanged(ByVal oldProfile As clsIOProfileSettings, ByVal newProfile As clsIOProfileSettings) Handles EditForm.On_ProfileChanged
        StoreProfile(oldProfile, newProfile)
        FillList(newProfile)
    End Sub

    Friend Shared Sub StoreProfile(ByVal oldProfile As clsIOProfileSettings, ByVal newProfile As clsIOProfileSettings)
        If oldProfile IsNot Nothing Then
            Profiles.Remove(oldProfile)
            clsIOProfileSettings.Delete(oldProfile.Number)
        End If
        Dim same As clsIOProfileSettings = Find(newProfile.Number)
        If same IsNot Nothing Then Profiles.Remove(same)
        newProfile.Save()
        Profiles.Add(newProfile)
        Profiles.Sort(Function(a, b) a.Number.CompareTo(b.Number))
    End Sub

End Class
