' Adds or edits one speech-dictionary entry, made of a word, its correction and the match-case and
' whole-word options. Show fills the fields from an item, or from defaults when none is given.
' BT_OK_Click checks the word, looks it up with find, and then adds, changes or asks a question
' whose callback finishes the work. Results go back to the owning dictionary form through its
' refresh flag, current item and list focus. Flag_SuppressDeactivate is raised around each Hide so
' the Deactivate handler leaves the temporary speaker's voice alone when the form closes itself.
Option Explicit On
Option Strict On
Imports Pronto.StandardDialogs
Public Class SpeechDictionaryDetails
    ''' <summary>
    ''' Shared but recreated by every constructor, so the most recently built form's localized
    ''' strings win.
    ''' </summary>
    Friend Shared strings As SpeechDictionaryDetails_Strings
    Private WithEvents FormReader As FormReader
    '
    'Data
    Private currentDict As SpeechDictionary
    Private currentItem As SpeechDictionary.SpeechDictItem
    Private currentDictForm As SpeechDictionaryUI
    ''' <summary>
    ''' Set in BT_OK_Click and read later by ExistingAlreadyExistsDone, so it must keep its value
    ''' until the question is answered.
    ''' </summary>
    Private existingItem As SpeechDictionary.SpeechDictItem
    '
    'Flags that should be members of FormReader, but aren't
    Private Flag_SuppressDeactivate As Boolean = False
    '
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        MyNew()
    End Sub
    '
    Private Sub MyNew()
        '
        'Strings
        strings = New SpeechDictionaryDetails_Strings
        '
        'Set up FormReader
        Me.FormReader = New FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            ' Overwrites the English defaults held in the strings object.
            .LocalizeStrings(strings, "MainMenu.xml", "")
            .SetCancelButton(BT_Cancel)
            .SetDefaultButton(BT_OK)
        End With
        '
        'Specify content for text boxes
        Dim CntDef As ParserControl
        ' The word box reads all symbols and the correction box is not parsed at all; both have
        ' dictionary processing switched off.
        CntDef = ParserControl.AllSymbols
        CntDef.dictionaryOn = False
        Me.TB_Word.ParserControlData = CntDef
        CntDef = New ParserControl(enVerbosity.DontParse, enNumbersOption.defaultOption, False)
        CntDef.dictionaryOn = False
        Me.TB_Correction.ParserControlData = CntDef
    End Sub
    '
    Friend Overloads Sub Show(ByVal dictForm As SpeechDictionaryUI, ByVal dictionary As SpeechDictionary, ByRef item As SpeechDictionary.SpeechDictItem)
        ' The form is shown first; the fields are filled afterwards.
        MyBase.Show()
        Me.currentDictForm = dictForm
        Me.currentDict = dictionary
        Me.currentItem = item
        '
        If (item IsNot Nothing) Then
            Me.TB_Word.Text = item.ref
            Me.TB_Correction.Text = item.text
            Me.CB_Case.Checked = item.MatchCase
            Me.CB_WholeWords.Checked = item.WholeWords
        Else
            Me.TB_Word.Text = ""
            Me.TB_Correction.Text = ""
            Me.CB_Case.Checked = False
            Me.CB_WholeWords.Checked = True
        End If
        '
        Me.TB_Word.Focus()
    End Sub
    '
    Private Sub SpeechDictionaryDetails_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Undoes the voice chosen in FormReader_ON_SpeechOut once the user leaves the form, but
        ' not when the form hides itself.
        If (Audio.SpeakerTemp IsNot Nothing) And Not Me.Flag_SuppressDeactivate Then
            Audio.SpeakerTemp.SetSingleVoice(Nothing)
        End If
    End Sub
    '
    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        'check that an entry to correct has been given
        If (Me.TB_Word.Text = "") Then
            MsgBox.ShowMessage(strings.WordToCorrectBlank, MsgBox.enMessageType.error)
            Me.TB_Word.Focus()
            Exit Sub
        End If
        'Check for spaces in entry
        If (Me.TB_Word.Text.IndexOf(" "c) >= 0) Then
            MsgBox.ShowMessage(strings.WordToCorrectContainsSpaces, MsgBox.enMessageType.error)
            Me.TB_Word.Focus()
            Exit Sub
        End If
        '
        Me.existingItem = Me.currentDict.find(Me.TB_Word.Text)
        'New item
        If (Me.currentItem Is Nothing) Then
            'Replace an existing entry?
            If (Me.existingItem IsNot Nothing) AndAlso (Me.existingItem.UserEntry) Then
                ' On Yes, NewAlreadyExistsDone adds the entry; on No, nothing is added.
                MsgBox.Show(strings.NewAlreadyExists, StandardDialogs.MsgBox.enButtons.YesNo, StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf NewAlreadyExistsDone)
            Else
                Me.Add()
            End If
        'Existing item
        ElseIf (Me.existingItem IsNot Nothing) AndAlso Not (Object.ReferenceEquals(Me.existingItem, Me.currentItem)) AndAlso (Me.existingItem.UserEntry) Then
            ' The edited item would take a word already held by another user entry. Yes removes
            ' the edited item and writes the fields into that other entry; No removes the other
            ' entry and keeps the edited one; Cancel changes nothing.
            MsgBox.Show(strings.ExistingAlreadyExists, StandardDialogs.MsgBox.enButtons.YesNoCancel, StandardDialogs.MsgBox.enDefaultBt.BtNo, AddressOf ExistingAlreadyExistsDone)
        Else
            ' Also reached when find returns the edited item itself, nothing, or a non-user entry.
            Me.Change(Nothing, Me.currentItem)
        End If
        Me.Flag_SuppressDeactivate = True
        Me.Hide()
        Me.Flag_SuppressDeactivate = False
    End Sub
    '
    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Flag_SuppressDeactivate = True
        Me.Hide()
        Me.currentDictForm.LB_Dictionary.Focus()
        Me.Flag_SuppressDeactivate = False
    End Sub
    '
    Private Sub Add()
        ' The new item is stored and passed to the dictionary form so that the form can point at
        ' it after the refresh.
        Me.currentItem = Me.currentDict.Add(Me.TB_Word.Text, Me.TB_Correction.Text, Me.CB_Case.Checked, Me.CB_WholeWords.Checked, Me.CB_WholeWords.Checked, True)
        Me.currentDictForm.updateDictionaryDisplay = True
        Me.currentDictForm.currentDictItem = Me.currentItem
        Me.currentDictForm.LB_Dictionary.Focus()
        MsgBox.ShowMessage(strings.WordAdded, MsgBox.enMessageType.hint_speechonly)
    End Sub
    '
    Private Sub Change(ByVal entryToRemove As SpeechDictionary.SpeechDictItem, ByVal entryToChange As SpeechDictionary.SpeechDictItem)
        ' The clashing entry is removed before Change writes the word into the surviving entry.
        If entryToRemove IsNot Nothing Then Me.currentDict.Remove(entryToRemove)
        Dim OKFlag As Boolean = Me.currentDict.Change(entryToChange, Me.TB_Word.Text, Me.TB_Correction.Text, Me.CB_Case.Checked, Me.CB_WholeWords.Checked, Me.CB_WholeWords.Checked, True)
        Me.currentDictForm.updateDictionaryDisplay = True
        Me.currentDictForm.currentDictItem = entryToChange
        Me.currentDictForm.LB_Dictionary.Focus()
        ' The refresh is requested even if Change fails; only the confirmation depends on OKFlag.
        If OKFlag Then
            MsgBox.ShowMessage(strings.EntryChanged, MsgBox.enMessageType.hint_speechonly)
        End If
    End Sub
    '
    Private Sub NewAlreadyExistsDone(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.Yes Then Me.Add()
    End Sub
    '
    Private Sub ExistingAlreadyExistsDone(ByVal result As System.Windows.Forms.DialogResult)
        ' For example, editing "teh" into "the" while another user entry holds "the": Yes keeps
        ' the other entry with the new fields, and No keeps the edited one.
        If result = Windows.Forms.DialogResult.Yes Then
            Me.Change(Me.currentItem, Me.existingItem)
        ElseIf result = Windows.Forms.DialogResult.No Then
            Me.Change(Me.existingItem, Me.currentItem)
        End If
    End Sub
    '
    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef template As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        ' Only the two text boxes are spoken here; other controls are left to FormReader's normal
        ' output.
        If C.C Is Me.TB_Word OrElse C.C Is Me.TB_Correction Then
            Dim v As Pronto.Audio.clsSpeaker.Voice = Audio.clsSpeaker.common.GetMatchingVoice(Me.currentDict.language)
            Audio.SpeakerTemp.SetSingleVoice(v)
            ' For a template "Word _CONTENT_ field", beforeText is "Word " and afterText is "
            ' field". When there is no placeholder, the whole template is spoken after the
            ' content.
            Dim pos As Integer = template.IndexOf("_CONTENT_")
            Dim beforeText As String, afterText As String
            If pos >= 0 Then
                beforeText = template.Substring(0, pos)
                afterText = template.Substring(pos + "_CONTENT_".Length)
            Else
                beforeText = ""
                afterText = template
            End If
            ' The framing text uses the system speaker, while the content uses the temporary
            ' speaker with the dictionary language's voice and no parsing.
            If beforeText.Trim <> "" Then Audio.SpeakerSystem.speak(beforeText, Nothing, False)
            Audio.SpeakerTemp.speak(content, ParserControl.DontParse, -1, Nothing, Nothing, False, True)
            If afterText.Trim <> "" Then Audio.SpeakerSystem.speak(afterText, Nothing, False)
            ' Both values are ByRef, so clearing them leaves the caller nothing more to speak.
            template = ""
            content = ""
        End If
    End Sub
    '
    '
    '
    Friend Class SpeechDictionaryDetails_Strings
        ''' <summary>
        ''' English defaults, replaced by LocalizeStrings when a translation is found.
        ''' </summary>
        Public WordToCorrectBlank As String = "Word to correct cannot be blank."
        Public WordToCorrectContainsSpaces As String = "Word to correct cannot contain spaces."
        Public NewAlreadyExists As String = "An entry for that word already exists. Replace the existing entry?"
        Public ExistingAlreadyExists As String = "Another entry for that word already exists. Replace that entry?"
        Public WordAdded As String = "Entry added"
        Public EntryChanged As String = "Entry changed"
    End Class
End Class
