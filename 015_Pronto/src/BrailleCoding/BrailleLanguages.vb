Imports Pronto.BrailleCoding

Namespace BrailleCoding

    ''' <summary>
    ''' Contains language-support-in-braille related macros
    ''' </summary>
    Public Class BrailleLanguages
        Implements System.Collections.IEnumerable

        Public LanguagesSupportedInBraille As String

        Private languageList As List(Of BrailleServices.languageItem)

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            ' Built-in list per device language in the format "code,name;code,name". Other device
            ' languages get English only.
            Select Case Config.DeviceLanguage
                Case 1031
                    LanguagesSupportedInBraille = "de,Deutsch;en,Englisch"
                Case 1033
                    LanguagesSupportedInBraille = "en,English;es,Spanish"
                Case 1036
                    LanguagesSupportedInBraille = "en,Anglais;fr,Français"
                Case 1030
                    LanguagesSupportedInBraille = "en,Engelsk;da,Dansk"
                Case Else
                    LanguagesSupportedInBraille = "en,English"
            End Select

            ' The list is built after this call, so any value it assigns to
            ' LanguagesSupportedInBraille is the one parsed.
            FormReader.LocalizeStrings_Shared(Me, "MainMenu.xml", "BrailleLanguageSupport", Nothing)
            GenerateLanguageList()
        End Sub

        ''' <summary>
        ''' reads the user string that contains comma separate languae names and ISO-code pairs, and
        ''' generates the list of the supported by braille languages.
        ''' </summary>
        Private Sub GenerateLanguageList()
            Dim la As BrailleServices.languageItem
            languageList = New List(Of BrailleServices.languageItem)
            ' A trailing ";" or a space around a code produces an entry that fails the check below
            ' and throws.
            For Each S As String In LanguagesSupportedInBraille.Split(";")
                If S IsNot Nothing Then
                    Dim w() As String = S.Split(",")
                    ' Each entry needs exactly one comma and a code of exactly two characters.
                    ' Otherwise the constructor aborts with an exception.
                    If (w.Length <> 2) OrElse (w(0).Length <> 2) Then
                        Throw New Exception("Error in ""Languages Supported in Braille"" localization string")
                    End If

                    la = New BrailleServices.languageItem(w(0), w(1))
                    languageList.Add(la)
                End If
            Next
            ' The list is sorted only here. Items from Add are appended afterwards without
            ' re-sorting.
            languageList.Sort()
        End Sub

        ''' <summary>
        ''' Adds a new language to the list.
        ''' </summary>
        ''' <param name="TwoLetterCode">ISO-code</param>
        ''' <param name="languageName">language name, e.g. "de-de" or "Deutsch"</param>
        ''' <remarks>This function is used for temporary additions, e.g. when a DTB-ID Set main language
        ''' is not listed there. It has also no effect, if a language with the same code already exists.</remarks>
        Friend Sub Add(ByVal TwoLetterCode As String, ByVal languageName As String)
            Dim la As New BrailleServices.languageItem(TwoLetterCode, languageName)

            'Add only, if it does not exist already:
            If Not languageList.Contains(la) Then
                languageList.Add(la)
            End If
        End Sub

        ''' <summary>
        ''' fills the listbox with the support languages
        ''' </summary>
        ''' <param name="listbox">the listbox to be filled</param>
        ''' <param name="defISOname">the default localname that is used for the selection</param>
        Public Sub FillListBox(ByVal listbox As Pronto.Controls.ListBox, ByVal defISOname As String)
            ' Updates are suspended so the listbox is not redrawn once per added item.
            listbox.BeginUpdate()
            listbox.Items.Clear()
            Dim index As Integer = -1
            For Each bl As BrailleServices.languageItem In languageList
                listbox.Items.Add(bl)
                ' If the code appears more than once, the last matching item is selected.
                If (defISOname IsNot Nothing) AndAlso (defISOname = bl.twoLetterCode) Then
                    index = listbox.Items.Count - 1
                End If
            Next
            If index = -1 Then
                ' When defISOname is Nothing or not in the list, the selection falls back to the
                ' system culture.
                listbox.SelectedItem = New BrailleServices.languageItem(BrailleServices.SystemCulture.TwoLetterISOLanguageName, BrailleServices.SystemCulture.NativeName)
            Else
                listbox.SelectedIndex = index
            End If
            listbox.EndUpdate()
        End Sub

        ''' <summary>
        ''' Implementatiopn of the IEnumerable interface
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' This is the live list's enumerator. Calling Add during enumeration makes List throw
            ' InvalidOperationException.
            Return languageList.GetEnumerator()
        End Function
    End Class

End Namespace
