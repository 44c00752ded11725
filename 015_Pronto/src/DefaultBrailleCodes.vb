' Lets the user pick, per language, default Braille codes for reading, writing and their technical
' (G0) variants, plus two dialog preferences and a computer-braille master switch. Construction
' loads the preferences from BrailleCodes.xml, localizes the form and calls RestoreDefaults. Show
' then fills the language list, fills the four code lists through RefreshDefaultControls and
' FillListBox, and sets enablement through updateVisibility. Changing the language refills all
' four lists, and changing either writing list re-checks whether the G0 warning checkbox is
' usable. OK stores each selection under the current language and saves the preferences, while
' Cancel only hides the form.
Imports Pronto.BrailleCoding
Public Class DefaultBrailleCodes
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared, so the loaded preferences can be reached without a form instance; each new form
    ''' replaces it with a freshly loaded object.
    ''' </summary>
    Friend Shared settings As BrailleCodeSettings

    ''' <summary>
    ''' Holder for the preferences read from and written to BrailleCodes.xml; both flags are True
    ''' before ReadUserData runs.
    ''' </summary>
    Friend Class BrailleCodeSettings
        'Nimmt das beim Aufruf der Anwendung gewählte Alphabet im Zeichensatz und markiert es, ohne dass man es von neuem auswählen muss
        Public SetReadingCodeInitiallyForEditing As Boolean = True
        ''' <summary>
        ''' Mirrored by CB_G0Warning, which is only enabled when the selected writing code and
        ''' technical writing code are different objects.
        ''' </summary>
        Public G0Warning As Boolean = True
    End Class

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        MyNew()
    End Sub
    ''' <summary>
    ''' Settings are created and loaded before the FormReader field is assigned a new FormReader
    ''' bound to this form. That reader then localizes the controls and wires the cancel and default
    ''' buttons. RestoreDefaults runs before any code list is filled from the shared default tables.
    ''' </summary>
    Private Sub MyNew()
        settings = New BrailleCodeSettings
        FormReader.ReadUserData(settings, "BrailleCodes.xml", "")

        'einstellungen zum ablesen
        FormReader = New Pronto.FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetCancelButton(BT_Cancel)
            .SetDefaultButton(BT_OK)
        End With

        'der editierbaren einstellungen
        Pronto.BrailleCoding.BrailleServices.RestoreDefaults()

        'events
        AddHandler LB_Language.SelectedIndexChanged, AddressOf LanguageChange
        ' Both writing lists share one handler because the G0 warning depends on the pair of
        ' selections.
        AddHandler LB_WriteDefs.SelectedIndexChanged, AddressOf writingCodeChange
        AddHandler LB_G0WriteDefs.SelectedIndexChanged, AddressOf writingCodeChange
    End Sub
    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Shadows the base Show so the lists are rebuilt on every display. The base Show runs first,
    ''' then the language list is filled, passing the system culture's two-letter code.
    ''' </summary>
    Friend Overloads Sub [Show]()
        MyBase.Show()
        Pronto.BrailleCoding.BrailleServices.LanguageList.FillListBox(LB_Language, Pronto.BrailleCoding.BrailleServices.SystemCulture.TwoLetterISOLanguageName)
        Dim initialControl As Control
        ' With at most one language there is nothing to choose, so the list is disabled; focus
        ' starts on the master switch in both branches.
        If LB_Language.Items.Count <= 1 Then
            LB_Language.Enabled = False
            initialControl = CB_MasterswitchComputerbraille
        Else
            LB_Language.Enabled = True
            initialControl = CB_MasterswitchComputerbraille
        End If


        ' Changing CB_MasterswitchComputerbraille.Checked raises CheckedChanged only when the
        ' value differs, so updateVisibility is also called directly below to cover the unchanged
        ' case.
        RefreshDefaultControls()
        ' These run after RefreshDefaultControls, because updateVisibility reads the item counts
        ' of the lists it fills.
        CB_ReadingGrade.Checked = settings.SetReadingCodeInitiallyForEditing
        CB_G0Warning.Checked = settings.G0Warning
        CB_MasterswitchComputerbraille.Checked = Braille.BrailleSettings.MasterswitchComputerbraille

        updateVisibility()

        FormReader.SetInitialFocus(initialControl)

    End Sub

    ''' <summary>
    ''' A checked master switch disables every code list and the reading checkbox. Otherwise the
    ''' reading lists are enabled, while the language and G0 lists also need more than one item. For
    ''' example, with the switch off and LB_G0WriteDefs holding one entry, showControls is True but
    ''' Count &gt; 1 is False, so the list stays disabled.
    ''' </summary>
    Private Sub updateVisibility()
        Dim showControls As Boolean = Not CB_MasterswitchComputerbraille.Checked
        LB_ReadDefs.Enabled = showControls
        LB_WriteDefs.Enabled = showControls
        LB_Language.Enabled = showControls And LB_Language.Items.Count > 1
        LB_G0ReadDefs.Enabled = showControls And LB_G0ReadDefs.Items.Count > 1
        LB_G0WriteDefs.Enabled = showControls And LB_G0WriteDefs.Items.Count > 1
        CB_ReadingGrade.Enabled = showControls
        ' When the controls are shown, the warning checkbox follows the writing selections rather
        ' than simply showControls.
        If showControls Then
            RefreshCBwarningEnable()
        Else
            CB_G0Warning.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Lists each code that is invariant-culture or matches the language and that passes the
    ''' defaults list's suitability type, wrapping each in a ContextualBrailleCodeListItem.
    ''' BeginUpdate and EndUpdate suppress redraws while the list is rebuilt.
    ''' </summary>
    Private Sub FillListBox(ByRef lb As Controls.ListBox, ByVal language As String, ByVal defaultsList As BrailleCodeDefaults)
        lb.BeginUpdate()
        lb.Items.Clear()

        Dim defaultCode As BrailleCodeObject
        defaultCode = defaultsList.FindSuitableCode(language)
        For Each bco As BrailleCodeObject In BrailleServices.AllBrailleCodes
            If bco.IsInvariantCulture OrElse
            bco.TwoLetterISOLanguageName = language Then
                If bco.Suitability(defaultsList.suitabilityType) Then

                    Dim listitem As New ContextualBrailleCodeListItem(bco)
                    lb.Items.Add(listitem)
                    ' Compared by reference, so only the exact object returned by FindSuitableCode
                    ' is preselected.
                    If bco Is defaultCode Then
                        lb.SelectedItem = listitem
                    End If
                End If
            End If
        Next
        ' When FindSuitableCode returns Nothing, the first entry is selected instead; an empty
        ' list keeps no selection.
        If lb.Items.Count > 0 AndAlso defaultCode Is Nothing Then lb.SelectedIndex = 0 'Karteikarte 10.1.a
        lb.EndUpdate()
    End Sub

    Private Sub LanguageChange(ByVal sender As Object, ByVal e As EventArgs)
        RefreshDefaultControls()
    End Sub

    Private Sub writingCodeChange(ByVal sender As Object, ByVal e As EventArgs)
        RefreshCBwarningEnable()
    End Sub

    ''' <summary>
    ''' Enables the warning only when both writing lists have a selection and they hold different
    ''' code objects. For example, the same BrailleCodeObject in both gives Enabled = False. If
    ''' either selection is missing, Enabled keeps its previous state.
    ''' </summary>
    Private Sub RefreshCBwarningEnable()
        If Not LB_WriteDefs.SelectedItem Is Nothing AndAlso Not LB_G0WriteDefs.SelectedItem Is Nothing Then
            Dim item1 As ContextualBrailleCodeListItem
            item1 = LB_WriteDefs.SelectedItem
            Dim item2 As ContextualBrailleCodeListItem
            item2 = LB_G0WriteDefs.SelectedItem
            If Not item1 Is Nothing AndAlso Not item2 Is Nothing Then
                CB_G0Warning.Enabled = (item1.brailleCode IsNot item2.brailleCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the system culture's language while the language list has no selection. Only
    ''' the G0 lists get their enablement here; the reading and writing lists are left to
    ''' updateVisibility.
    ''' </summary>
    Private Sub RefreshDefaultControls()
        Dim language As String = ""
        If LB_Language.SelectedItem Is Nothing Then
            language = Pronto.BrailleCoding.BrailleServices.SystemCulture.TwoLetterISOLanguageName
        Else
            language = CType(LB_Language.SelectedItem, Pronto.BrailleCoding.BrailleServices.languageItem).twoLetterCode
        End If
        FillListBox(LB_ReadDefs, language, Pronto.BrailleCoding.BrailleServices.ReadingDefaultCodes)
        FillListBox(LB_WriteDefs, language, Pronto.BrailleCoding.BrailleServices.WritingDefaultCodes)
        FillListBox(LB_G0ReadDefs, language, Pronto.BrailleCoding.BrailleServices.TechnicalReadingDefaultCodes)
        If LB_G0ReadDefs.Items.Count <= 1 Then
            LB_G0ReadDefs.Enabled = False
        Else
            LB_G0ReadDefs.Enabled = True
        End If
        FillListBox(LB_G0WriteDefs, language, Pronto.BrailleCoding.BrailleServices.TechnicalWritingDefaultCodes)
        If LB_G0WriteDefs.Items.Count <= 1 Then
            LB_G0WriteDefs.Enabled = False
        Else
            LB_G0WriteDefs.Enabled = True
        End If
        RefreshCBwarningEnable()


    End Sub

    Private Sub CB_MasterswitchComputerbraille_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_MasterswitchComputerbraille.CheckedChanged
        updateVisibility()
    End Sub

    ''' <summary>
    ''' Nothing is written here; the next Show refills the lists from the stored tables and the
    ''' checkboxes from settings, discarding any edits.
    ''' </summary>
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Each of the four tables receives the selected code under the current language, and Backup
    ''' runs only when Add returns True. The preferences are written to BrailleCodes.xml every time.
    ''' </summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        Dim language As String
        If LB_Language.SelectedItem Is Nothing Then
            language = Pronto.BrailleCoding.BrailleServices.SystemCulture.TwoLetterISOLanguageName
        Else
            language = CType(LB_Language.SelectedItem, Pronto.BrailleCoding.BrailleServices.languageItem).twoLetterCode
        End If
        If Not LB_ReadDefs.SelectedItem Is Nothing Then
            If Pronto.BrailleCoding.BrailleServices.ReadingDefaultCodes.Add(language, CType(LB_ReadDefs.SelectedItem, ContextualBrailleCodeListItem).brailleCode) Then _
            Pronto.BrailleCoding.BrailleServices.ReadingDefaultCodes.Backup()
        End If
        If Not LB_WriteDefs.SelectedItem Is Nothing Then
            If Pronto.BrailleCoding.BrailleServices.WritingDefaultCodes.Add(language, CType(LB_WriteDefs.SelectedItem, ContextualBrailleCodeListItem).brailleCode) Then _
            Pronto.BrailleCoding.BrailleServices.WritingDefaultCodes.Backup()
        End If
        If Not LB_G0ReadDefs.SelectedItem Is Nothing Then
            If Pronto.BrailleCoding.BrailleServices.TechnicalReadingDefaultCodes.Add(language, CType(LB_G0ReadDefs.SelectedItem, ContextualBrailleCodeListItem).brailleCode) Then _
            Pronto.BrailleCoding.BrailleServices.TechnicalReadingDefaultCodes.Backup()
        End If
        If Not LB_G0WriteDefs.SelectedItem Is Nothing Then
            If Pronto.BrailleCoding.BrailleServices.TechnicalWritingDefaultCodes.Add(language, CType(LB_G0WriteDefs.SelectedItem, ContextualBrailleCodeListItem).brailleCode) Then _
            Pronto.BrailleCoding.BrailleServices.TechnicalWritingDefaultCodes.Backup()
        End If
        settings.SetReadingCodeInitiallyForEditing = CB_ReadingGrade.Checked
        settings.G0Warning = CB_G0Warning.Checked
        FormReader.WriteUserData(settings, "BrailleCodes.xml", "")

        ' The master switch is saved, and the main menu refreshed, only when the checkbox differs
        ' from the stored value.
        If CB_MasterswitchComputerbraille.Checked <> Braille.BrailleSettings.MasterswitchComputerbraille Then
            Braille.BrailleSettings.MasterswitchComputerbraille = CB_MasterswitchComputerbraille.Checked
            Braille.SaveUserData()
            ProntoMenu.updateVisibility()
        End If

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Wraps a code for display in the lists. Print-context codes are shown by BrailleCodeName and
    ''' all others by TranslatorName. IsSystemText and RetainCase return the constants True and
    ''' False.
    ''' </summary>
    Friend Class ContextualBrailleCodeListItem
        Implements IBrailleString
        Public brailleCode As BrailleCodeObject

        Public Sub New(ByVal t As BrailleCodeObject)
            MyBase.New()
            brailleCode = t
        End Sub

        ReadOnly Property IsSystemText() As Boolean Implements IBrailleString.IsSystemText
            Get
                Return True
            End Get
        End Property

        ReadOnly Property RetainCase() As Boolean Implements IBrailleString.RetainCase
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property ToBrailleString(ByVal forSpeech As Boolean) As BrailleString Implements IBrailleString.ToBrailleString
            Get
                If brailleCode.Context = enContext.print Then
                    Return brailleCode.BrailleCodeName.clone
                Else
                    Return brailleCode.TranslatorName.clone
                End If
            End Get

        End Property
        ''' <summary>
        ''' Returns the plain content of the same name that ToBrailleString chooses, so both views
        ''' of an item agree.
        ''' </summary>
        Public Overrides Function ToString() As String
            If brailleCode.Context = enContext.print Then
                Return brailleCode.BrailleCodeName.content
            Else
                Return brailleCode.TranslatorName.content
            End If

        End Function
    End Class

End Class
