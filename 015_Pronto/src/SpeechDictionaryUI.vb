''' <summary>
''' Lets the user browse and edit the speech dictionary for a chosen language. Choosing an entry in
''' LB_Language makes UpdateListBoxes fetch that language's parser and dictionary and fill
''' LB_Dictionary with the dictionary's user entries. Add and Edit open one shared
''' SpeechDictionaryDetails dialog, and Delete asks through an asynchronous message box whose
''' callback removes the entry. OK saves; Cancel asks whether to save when there are changes.
''' currentDict, currentParser, currentDictItem and updateDictionaryDisplay carry state between
''' these handlers, and Show resets them so the first refresh always repopulates. Speech for the
''' dictionary list is intercepted so each entry is spoken in a voice matching the dictionary's
''' language.
''' </summary>
Public Class SpeechDictionaryUI

    Private WithEvents FormReader As FormReader
    Private currentParser As Pronto.SpeechParser.Parser
    Private currentDict As SpeechDictionary
    Private DictDetailsDialog As SpeechDictionaryDetails

    Friend Class SpeechDictionaryUI_Strings

        ''' <summary>
        ''' _ENTRY_ is a placeholder that BT_Delete_Click replaces with the selected entry's ref.
        ''' </summary>
        Public DeleteQuery As String = "OK to remove ""_ENTRY_"" from dictionary?"
        Public EntryRemoved As String = "Entry removed"
        Public SaveChanges As String = "Save changes?"
    End Class
    ''' <summary>
    ''' Shared so the message box callbacks and handlers can reach it through the class name; MyNew
    ''' creates a fresh instance and passes it to LocalizeStrings.
    ''' </summary>
    Friend Shared strings As SpeechDictionaryUI_Strings
    ''' <summary>
    ''' When True, the next UpdateListBoxes repopulates the list even if the dictionary is
    ''' unchanged; Show and a confirmed delete set it, and every refresh clears it.
    ''' </summary>
    Friend updateDictionaryDisplay As Boolean
    ''' <summary>
    ''' Entry to reselect after repopulating; if it is no longer in the list, selection falls back
    ''' to the first entry.
    ''' </summary>
    Friend currentDictItem As Object
    'this is totally hackster and weird, I know; upon pressing edit, sometimes, period
    'speechdictionarydetails gets deactivated, after which it does not keep its focus
    'so, to prevent this, whenever speechdictionarydetails isinvoked, this boolean is set to true
    Private Flag_SuppressDeactivate As Boolean = False

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen
        Me.MyNew()

    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        strings = New SpeechDictionaryUI_Strings
        Dim pcd As ParserControl


        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(strings, "MainMenu.xml", "")
            .SetCancelButton(BT_Cancel)
            .SetDefaultButton(BT_OK)
        End With
        ' All symbols are handled with dictionary processing switched off, so entries in the list
        ' are read without dictionary substitution.
        pcd = ParserControl.AllSymbols
        pcd.dictionaryOn = False
        Me.LB_Dictionary.ParserControlData = pcd
    End Sub

    Friend Overloads Sub Show()
        MyBase.Show()
        ' Clearing currentDict makes the next UpdateListBoxes see a different dictionary and
        ' refill the list.
        currentParser = Nothing
        currentDict = Nothing
        SpeechParser.dic.FillLanguageList(Me.LB_Language)
        currentDictItem = Nothing
        updateDictionaryDisplay = True
        FormReader.SetInitialFocus(Me.LB_Language)
    End Sub

    Private Sub SpeechDictionaryUI_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Deactivate
        ' Releases the single voice on the temp speaker when the form loses activation, except
        ' while the details dialog is being opened.
        If (Not Audio.SpeakerTemp Is Nothing) And (Me.Flag_SuppressDeactivate = False) Then
            Audio.SpeakerTemp.SetSingleVoice(Nothing)
        End If
    End Sub

    Private Sub LB_Language_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles LB_Language.SelectedIndexChanged
        UpdateListBoxes()
    End Sub

    Private Sub LB_Dictionary_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles LB_Dictionary.GotFocus
        ' Refreshes when focus returns, e.g. after a message box; the list is only refilled if
        ' updateDictionaryDisplay is set or a different dictionary is selected.
        UpdateListBoxes()
    End Sub

    Private Sub UpdateListBoxes()

        Dim P As SpeechParser.Parser = SpeechParser.dic.GetSelectedParser(Me.LB_Language)
        Dim D As SpeechDictionary = SpeechParser.dic.GetSelectedDictionary(Me.LB_Language)

        If Not D Is Nothing Then
            ' After a delete the flag is True, so the list is refilled even for the same language;
            ' reselecting the same dictionary with the flag False leaves the list and its
            ' selection alone.
            If updateDictionaryDisplay = True OrElse Not Equals(D, currentDict) Then
                D.PopulateUserList(LB_Dictionary)
                If LB_Dictionary.Items.Count > 0 Then
                    If Not currentDictItem Is Nothing AndAlso LB_Dictionary.Items.Contains(currentDictItem) Then
                        LB_Dictionary.SelectedItem = currentDictItem
                    Else
                        LB_Dictionary.SelectedIndex = 0
                    End If
                End If
            End If
        Else
            ' The language has no dictionary, so the list is emptied and the buttons below are
            ' disabled.
            LB_Dictionary.Items.Clear()
        End If

        updateDictionaryDisplay = False

        currentParser = P
        currentDict = D

        ' Edit and Delete read SelectedItem, so they are enabled only while the list has entries.
        BT_Delete.Enabled = LB_Dictionary.Items.Count > 0
        BT_Edit.Enabled = LB_Dictionary.Items.Count > 0
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BT_OK.Click

        If Not currentDict Is Nothing Then
            currentDict.Save()
        End If

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Callback for the save prompt: Yes saves and hides, No calls LoadDictionaries on the current
    ''' parser before hiding, and any other result keeps the form open with focus on the list.
    ''' </summary>
    Private Sub MBSaveDict_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = System.Windows.Forms.DialogResult.Yes Then
            currentDict.Save()
            Me.Hide()
        ElseIf result = System.Windows.Forms.DialogResult.No Then
            currentParser.LoadDictionaries()
            Me.Hide()
        Else
            LB_Dictionary.Focus()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BT_Cancel.Click
        If (Not currentDict Is Nothing) AndAlso currentDict.HasChanged Then
            StandardDialogs.MsgBox.Show(SpeechDictionaryUI.strings.SaveChanges, StandardDialogs.MsgBox.enButtons.YesNoCancel, StandardDialogs.MsgBox.enDefaultBt.BtYes, _
            AddressOf MBSaveDict_done)
        Else
            Me.Hide()
        End If
    End Sub

    Private Sub BT_Add_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BT_Add.Click

        ' Created on first use and reused for every later Add or Edit.
        If DictDetailsDialog Is Nothing Then
            DictDetailsDialog = New SpeechDictionaryDetails
        End If
        If Not currentDict Is Nothing Then
            Me.Flag_SuppressDeactivate = True
            ' A Nothing item is passed to the dialog for a new entry, unlike Edit which passes the
            ' selected one.
            Dim newItem As SpeechDictionary.SpeechDictItem = Nothing
            DictDetailsDialog.Show(Me, currentDict, newItem)
            Me.Flag_SuppressDeactivate = False
        End If
    End Sub

    Private Sub BT_Edit_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BT_Edit.Click

        If DictDetailsDialog Is Nothing Then
            DictDetailsDialog = New SpeechDictionaryDetails
        End If

        Dim speechDictItem As SpeechDictionary.SpeechDictItem = Me.LB_Dictionary.SelectedItem
        ' The flag is only True for the duration of the Show call, so only a deactivation raised
        ' while opening the dialog is ignored.
        Me.Flag_SuppressDeactivate = True
        DictDetailsDialog.Show(Me, currentDict, speechDictItem)
        Me.Flag_SuppressDeactivate = False

    End Sub

    Private Sub MBDelDict_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = System.Windows.Forms.DialogResult.Yes Then
            ' Remove's return value becomes the entry to reselect, and the flag forces a refill on
            ' the UpdateListBoxes that the Focus call below triggers.
            currentDictItem = currentDict.Remove(Me.LB_Dictionary.SelectedItem)
            updateDictionaryDisplay = True
            StandardDialogs.MsgBox.ShowMessage( _
            SpeechDictionaryUI.strings.EntryRemoved, StandardDialogs.MsgBox.enMessageType.hint_speechonly)
        End If
        LB_Dictionary.Focus()
    End Sub

    Private Sub BT_Delete_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BT_Delete.Click

        Dim speechDictItem As SpeechDictionary.SpeechDictItem = Me.LB_Dictionary.SelectedItem
        Dim Q As String = strings.DeleteQuery.Replace("_ENTRY_", speechDictItem.ref)
        StandardDialogs.MsgBox.Show( _
        Q, _
        StandardDialogs.MsgBox.enButtons.YesNo, _
        StandardDialogs.MsgBox.enDefaultBt.BtYes, _
        AddressOf MBDelDict_done)
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef template As String, ByRef ContentSpeechControl As ParserControl) _
        Handles FormReader.ON_SpeechOut
        ' Only the dictionary list is handled here. The template is split at _CONTENT_: text
        ' before it is spoken by the system speaker, the content by the temp speaker in the
        ' dictionary's language voice without parsing, then the text after it. E.g. "Entry
        ' _CONTENT_ selected" gives p1 "Entry " and p2 " selected"; with no placeholder, the whole
        ' template is spoken after the content.
        If C.C Is Me.LB_Dictionary AndAlso Not currentDict Is Nothing Then
            Dim contentVoice As Audio.clsSpeaker.Voice = Audio.clsSpeaker.common.GetMatchingVoice(currentDict.language)
            Audio.SpeakerTemp.SetSingleVoice(contentVoice)

            Dim i As Integer = template.IndexOf("_CONTENT_")
            Dim p1, p2 As String
            If i >= 0 Then
                p1 = template.Substring(0, i)
                p2 = template.Substring(i + "_CONTENT_".Length)
            Else
                p1 = ""
                p2 = template
            End If
            If p1.Trim <> "" Then
                Audio.SpeakerSystem.speak(p1, Nothing, False)
            End If
            Audio.SpeakerTemp.speak(content, ParserControl.DontParse, -1, Nothing, Nothing, False, True)
            If p2.Trim <> "" Then
                Audio.SpeakerSystem.speak(p2, Nothing, False)
            End If

            ' Both are ByRef, so FormReader gets empty strings back because everything was already
            ' spoken here.
            template = ""
            content = ""
        End If
    End Sub
End Class
