' Extends the Windows Forms text box so its content can be shown either as print or as braille,
' while callers still read and write print text and print positions. CultureID records which form
' the base text holds now. SetCulture converts between the two forms and keeps a print copy in
' originalText. When the box holds braille, the shadowed Text, SelectionStart, SelectionLength and
' SelectedText properties decontract or map positions through DecontractWithIndexes. Reading and
' writing codes are chosen on focus and on input by SetReadingCulture and SetWritingCulture, and
' the braille code popup changes them through the controlInterface methods. The nested
' clsBrlCodeControl records whether a chosen code is temporary or permanent, and
' resetBrailleSettings restores or clears the codes from it.
Imports Pronto.BrailleCoding
Imports Pronto.Utils

Namespace Controls
    ''' <summary>
    ''' Text box whose base text may hold print or braille; the Braille-prefixed properties expose
    ''' raw base-control positions and text, while the shadowed ones work in print terms.
    ''' </summary>
    <System.ComponentModel.DesignTimeVisible(True)> _
    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        Implements BrailleCodePopUp.controlInterface

        ''' <summary>
        ''' Hooking GotFocus makes every focus start a fresh braille interaction through
        ''' CultureReset, with the technical-code warning re-armed.
        ''' </summary>
        Public Sub New()
            AddHandler Me.GotFocus, AddressOf Me.MyGotFocus
            ' Text changes are reported normally until SetCulture raises this flag around its own
            ' rewrites.
            Me.contractingText = False
        End Sub

#Region "Shadowed Properties"
#Region "Access to original Parent Control"
        Private _ShowWholeWords As Boolean = False
        Public Shadows Property ShowWholeWords() As Boolean
            <System.ComponentModel.DefaultValue(False)> _
            Get
                Return _ShowWholeWords
            End Get
            Set(ByVal Value As Boolean)
                _ShowWholeWords = Value
            End Set
        End Property


        ''' <summary>
        ''' Chooses ContentLCID instead of SystemLCID for the default print culture, as used by
        ''' CultureID, CultureReset and the Text setter.
        ''' </summary>
        Private _UseReadingVoiceForContent As Boolean = False
        Public Shadows Property UseReadingVoiceForContent() As Boolean
            Get
                Return _UseReadingVoiceForContent
            End Get
            Set(ByVal Value As Boolean)
                _UseReadingVoiceForContent = Value
            End Set
        End Property

        Private _parserControlData As ParserControl = ParserControl.Normal
        Public Shadows Property ParserControlData() As ParserControl
            Get
                Return _parserControlData
            End Get
            Set(ByVal Value As ParserControl)
                _parserControlData = Value
            End Set
        End Property

        Private _UseReadingVoiceForLabel As Boolean = False
        Public Shadows Property UseReadingVoiceForLabel() As Boolean
            <System.ComponentModel.DefaultValue(False)> _
            Get
                Return _UseReadingVoiceForLabel
            End Get
            Set(ByVal Value As Boolean)
                _UseReadingVoiceForLabel = Value
            End Set
        End Property


        ''' <summary>
        ''' An Integer set to Nothing is 0, which matches the DefaultValue attribute on LabelLCID.
        ''' </summary>
        Private _LCID As Integer = Nothing
        Public Shadows Property LabelLCID() As Integer
            <System.ComponentModel.DefaultValue(0)> _
            Get
                Return _LCID
            End Get
            Set(ByVal Value As Integer)
                _LCID = Value
            End Set
        End Property

        Private _sayIfEmpty As Boolean = False
        <System.ComponentModel.DefaultValue(False)> _
        Public Shadows Property SayIfEmpty() As Boolean
            Get
                Return _sayIfEmpty
            End Get
            Set(ByVal Value As Boolean)
                _sayIfEmpty = Value
            End Set
        End Property
#End Region

#Region "Testvariables"

        Private _ptbModified As Boolean = False
        Friend Shadows Property ptbModified() As Boolean
            Get
                Return _ptbModified
            End Get
            Set(ByVal Value As Boolean)
                _ptbModified = Value
                ' Any assignment, True or False, drops the stored print copy, so later Text reads
                ' and culture changes work from the box's current content instead of an older
                ' original.
                Me.originalText = Nothing
            End Set
        End Property

#End Region

#End Region

#Region "announce in different language OBSOLETE"

        Private _numericEntry As Boolean = False
        <System.ComponentModel.DefaultValue(False)> _
        Public Property NumericEntry() As Boolean
            Get
                Return _numericEntry
            End Get
            Set(ByVal Value As Boolean)
                _numericEntry = Value
            End Set
        End Property

        Private _capitalizationOption As enCapitalizationOption
        <System.ComponentModel.DefaultValue(enCapitalizationOption.None)> _
        Public Property CapitalizationOption() As enCapitalizationOption
            Get
                Return _capitalizationOption
            End Get
            Set(ByVal Value As enCapitalizationOption)
                _capitalizationOption = Value
            End Set
        End Property

#End Region

#Region "Additional properties"

        ''' <summary>
        ''' Checked first by GiveTechnicalBrailleWarning; when set, that function returns Nothing.
        ''' </summary>
        Private _supressBrailleCodeWarning As Boolean
        Public Property SupressBrailleCodeWarning() As Boolean
            Get
                Return _supressBrailleCodeWarning
            End Get
            Set(ByVal Value As Boolean)
                _supressBrailleCodeWarning = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwards to formReaderTextBox without a Nothing check, so that field has to be assigned
        ''' before this property is used.
        ''' </summary>
        Public Property showBrailleBusy() As Boolean
            Get
                Return formReaderTextBox.showBrailleBusy
            End Get
            Set(ByVal Value As Boolean)
                formReaderTextBox.showBrailleBusy = Value
            End Set
        End Property
        Friend formReaderTextBox As FormReader.clsTextBoxControl
#End Region

#Region "Internal Textbox procedures / functions"

        ''' <summary>
        ''' Wraps a single typed character as a BrailleString in the current culture and lets the
        ''' writing code adjust it. Numeric entry takes precedence over capitalisation; with no
        ''' writing code, or with neither option set, the character comes back unchanged.
        ''' </summary>
        Friend Function checkBrailleOptions(ByVal c As Char) As String
            Dim bs As New BrailleString(CStr(c), Me.CultureID)
            If Me.writingBrailleCode IsNot Nothing Then
                If NumericEntry Then
                    Me.writingBrailleCode.CorrectNumericString(bs)
                ElseIf Me.CapitalizationOption <> enCapitalizationOption.None Then
                    Me.writingBrailleCode.CorrectAutocapitalString(bs, Me.CapitalizationOption)
                End If
            End If
            Return bs.content
        End Function

        ''' <summary>
        ''' Each focus clears any unfinished input and re-arms GiveTechnicalBrailleWarning, so one
        ''' warning can be given again in this interaction.
        ''' </summary>
        Protected Sub MyGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.CultureReset()
            Me.techWarningGiven = False
        End Sub

        Friend Sub MasterSwitchComputerBrailleChanged()
            Me.CultureReset()
        End Sub
        ''' <summary>
        ''' Ends any input in progress and, unless a popup or software choice is in force, clears
        ''' the codes so they are chosen anew. With UseReadingVoiceForContent, a print culture
        ''' (current or the saved original) is moved to ContentLCID in unicode, except when its LCID
        ''' is the neutral content LCID.
        ''' </summary>
        Friend Sub CultureReset()
            Me.InputInProgress = False
            ' Only the None state resets here; Temporary, Permanent and Software choices survive
            ' focus changes until the Text, LCID or BrailleText setter runs resetBrailleSettings.
            If Me.brlCodeControl.Permanence = enBrlCodeControl.None Then
                resetBrailleSettings()
                If Me.UseReadingVoiceForContent Then
                    If Me.originalText IsNot Nothing AndAlso Me.originalText.Context = enContext.print AndAlso Me.originalText.BrlCuID.LCID <> BrailleServices.NeutralContentLCID Then Me.originalText.BrlCuID = New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode)
                    If Me.CultureID.Context = enContext.print AndAlso Me.CultureID.LCID <> BrailleServices.NeutralContentLCID Then Me.CultureID = New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode)
                End If
            End If
        End Sub

#End Region

#Region "Original Braille Code PopUp Properties"

        ''' <summary>
        ''' The cached favourite is dropped when the reading or writing code no longer matches it or
        ''' it was removed from BrailleServices.Favourites. A replacement is then looked up by the
        ''' two codes and the context, with technical taking precedence over uncontracted; with an
        ''' empty favourites list the result stays Nothing.
        ''' </summary>
        Private Property currentFavourite() As FavouritesItem
            Get
                If Me._currentFavourite IsNot Nothing Then
                    If Me.readingBrailleCode <> Me._currentFavourite.readingBrailleCode OrElse Me.writingBrailleCode <> Me._currentFavourite.writingBrailleCode Then
                        Me._currentFavourite = Nothing
                    Else
                        If Not BrailleServices.Favourites.Contains(Me._currentFavourite) Then
                            Me._currentFavourite = Nothing
                        End If
                    End If
                End If
                If Me._currentFavourite Is Nothing AndAlso BrailleServices.Favourites.Count > 0 Then
                    Dim context As enBrailleContext = enBrailleContext.NormalContext
                    If Me.NonLiteraryContext Then
                        context = enBrailleContext.TechnicalContext
                    ElseIf Me.UncontractedContext Then
                        context = enBrailleContext.UncontractedContext
                    End If
                    Me._currentFavourite = BrailleServices.Favourites.FindByCodes(Me.readingBrailleCode, Me.writingBrailleCode, context)
                End If
                Return Me._currentFavourite
            End Get
            Set(ByVal Value As FavouritesItem)
                Me._currentFavourite = Value
            End Set
        End Property
        Private _currentFavourite As FavouritesItem

        ''' <summary>
        ''' Clearing CurrentBrailleCodeObject makes its getter look up a fresh default for the
        ''' current CultureID on next read; brlCodeControl then restores or clears the codes
        ''' according to its permanence.
        ''' </summary>
        Private Sub resetBrailleSettings()
            Me.CurrentBrailleCodeObject = Nothing
            Me.InputInProgress = False

            Me.brlCodeControl.resetBrailleSettings(Me)
        End Sub

#Region "PopUpHandler"
#Region "Sub Save"
        ''' <summary>
        ''' Fills the popup list with the favourites when the current codes match one, and otherwise
        ''' with all braille codes. viewAllCodes is ByRef, so the caller learns when it was forced
        ''' to True. The Always box mirrors a Permanent setting, and correcting is disabled on a
        ''' read-only box.
        ''' </summary>
        Friend Sub SetupBrailleCodePopup(ByVal lb As ListBox, ByVal cbAlways As System.Windows.Forms.CheckBox, ByVal btnCorrect As System.Windows.Forms.Button, ByRef viewAllCodes As Boolean) Implements BrailleCodePopUp.controlInterface.SetupBrailleCodePopup
            If Not viewAllCodes AndAlso Me.currentFavourite Is Nothing Then viewAllCodes = True
            If viewAllCodes Then
                BrailleServices.AllBrailleCodes.FillListBox(lb, Me.CurrentBrailleCodeObject)
            Else
                BrailleServices.Favourites.FillListBox(lb, Me.currentFavourite)
            End If
            cbAlways.Checked = Me.brlCodeControl.Permanence = enBrlCodeControl.Permanent
            btnCorrect.Enabled = Not Me.ReadOnly
        End Sub

        ''' <summary>
        ''' Applies a choice from the popup. The choice is either a FavouritesItem with separate
        ''' reading and writing codes, or a single BrailleCodeObject used for both. A code is taken
        ''' only for the purpose it suits, and choosing a plain code clears the current favourite.
        ''' </summary>
        Friend Sub SetSelectedBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean) Implements BrailleCodePopUp.controlInterface.SetSelectedBrailleCode
            If brailleCode Is Nothing Then Exit Sub

            Dim setReading As Boolean = False
            Dim setWriting As Boolean = False
            If TypeOf brailleCode Is FavouritesItem Then
                Dim fv As FavouritesItem = DirectCast(brailleCode, FavouritesItem)
                Me.currentFavourite = fv
                If fv.readingBrailleCode.IsSuitableForReading Then
                    Me.readingBrailleCode = fv.readingBrailleCode
                    setReading = True
                End If
                If fv.writingBrailleCode.IsSuitableForWriting Then
                    Me.writingBrailleCode = fv.writingBrailleCode
                    setWriting = True
                End If
            ElseIf TypeOf brailleCode Is BrailleCodeObject Then
                Dim bc As BrailleCodeObject = DirectCast(brailleCode, BrailleCodeObject)
                If bc.IsSuitableForReading Then
                    Me.readingBrailleCode = bc
                    setReading = True
                End If
                If bc.IsSuitableForWriting Then
                    Me.writingBrailleCode = bc
                    setWriting = True
                End If
                Me.currentFavourite = Nothing
            End If
            ' During input the text is converted to the new writing code. If the choice offers no
            ' writing code, input ends and the writing code is cleared, so SetWritingCulture picks
            ' one again; because input has ended, the next block then applies the reading code.
            If Me.InputInProgress Then
                If setWriting Then
                    Me.SetCulture(Me.writingBrailleCode, enBraillePurposes.forWriting)
                Else
                    Me.InputInProgress = False
                    Me.writingBrailleCode = Nothing
                End If
            End If
            If Not Me.InputInProgress Then
                If setReading Then
                    Me.SetCulture(Me.readingBrailleCode, enBraillePurposes.forReading)
                End If
            End If
            ' Permanent keeps the favourite, or the two codes when no favourite is current, so
            ' resetBrailleSettings can restore them; otherwise the choice is Temporary and is
            ' cleared on the next reset.
            If Not permanent Then
                Me.brlCodeControl.SetTemporary()
            Else
                Me.brlCodeControl.SetPermanent(Me.currentFavourite, Me.readingBrailleCode, Me.writingBrailleCode)
            End If
        End Sub

        ''' <summary>
        ''' Tells the box its existing text was in a different code than assumed, instead of
        ''' translating it. Print to braille contracts the text with the current code (display mode
        ''' True) and loads it as braille. Braille to print maps each character through the dots
        ''' table. Within the same context only the culture label changes.
        ''' </summary>
        Friend Sub CorrectBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean) Implements BrailleCodePopUp.controlInterface.CorrectBrailleCode
            If brailleCode Is Nothing Then Exit Sub
            Dim newBrailleCode As BrailleCodeObject = DirectCast(brailleCode, BrailleCodeObject)
            If newBrailleCode Is Nothing Then Exit Sub
            If Me.CultureID.Context = enContext.print And newBrailleCode.Context = enContext.braille Then
                If Me.CurrentBrailleCodeObject Is Nothing Then Exit Sub
                Dim s As String = Me.CurrentBrailleCodeObject.Contract(Me.BrailleText.content, True)
                Me.BrailleText = New BrailleString(s, newBrailleCode.BrlCuID)

            ElseIf Me.CultureID.Context = enContext.braille And newBrailleCode.Context = enContext.print Then
                Dim sb As New System.Text.StringBuilder(Me.BrailleText)
                For i As Integer = 0 To sb.Length - 1
                    ' Keeps the low eight bits of each character's code and lets
                    ' Braille.Tables.dots_to_char supply the print character for them.
                    sb(i) = Braille.Tables.dots_to_char(CByte(AscW(sb(i)) And &HFF))
                Next
                Me.BrailleText = New BrailleString(sb.ToString, newBrailleCode.BrlCuID)
            Else
                Me.CultureID = newBrailleCode.BrlCuID
            End If
            ' These assignments follow the BrailleText setter, which resets the codes and marks
            ' the setting Software, so they override what that setter chose.
            Me.CurrentBrailleCodeObject = newBrailleCode
            Me.readingBrailleCode = newBrailleCode
            Me.writingBrailleCode = newBrailleCode
            If permanent Then Me.brlCodeControl.SetPermanent(Nothing, newBrailleCode, newBrailleCode) Else Me.brlCodeControl.SetTemporary()
        End Sub

        Friend Sub SetFocus() Implements BrailleCodePopUp.controlInterface.SetFocus
            Me.Focus()
        End Sub

#End Region
#End Region
#End Region

#Region "CultureID Handling"
#Region "Reading and Writing Textbox properties"
        ''' <summary>
        ''' With nothing stored, the getter builds a new unicode culture from ContentLCID or
        ''' SystemLCID on each read without keeping it; assigning Nothing stores such a culture.
        ''' </summary>
        Friend Property CultureID() As BrailleCultureID
            Get
                If Me._BrlCuID Is Nothing Then
                    Dim i As Integer
                    If Me.UseReadingVoiceForContent Then
                        i = BrailleServices.ContentLCID()
                    Else
                        i = BrailleServices.SystemLCID()
                    End If
                    Return New BrailleCultureID(i, enBrailleCodes.unicode)
                Else
                    Return Me._BrlCuID
                End If
            End Get
            Set(ByVal Value As BrailleCultureID)
                If Value Is Nothing Then
                    Dim i As Integer
                    If Me.UseReadingVoiceForContent Then
                        i = BrailleServices.ContentLCID()
                    Else
                        i = BrailleServices.SystemLCID()
                    End If
                    Me._BrlCuID = New BrailleCultureID(i, enBrailleCodes.unicode)
                Else
                    Me._BrlCuID = Value
                End If
            End Set
        End Property
        Private _BrlCuID As BrailleCultureID   'the Language Code in which the input operates in the present text box interaction

#Region "Setting Reading Culture"
        ''' <summary>
        ''' Sets the culture in which the reading of the textbox occurs to the 
        ''' Braille Code, which has been assigned to this textbox
        ''' </summary>
        ''' <remarks>
        ''' this needs to be done when the Control is activated or when the TextBOx is written to
        ''' </remarks>
        Friend Sub SetReadingCulture()
            ' Skipped while input is in progress, so typing is not interrupted by a switch to the
            ' reading code.
            If Not Me.InputInProgress Then
                Dim LB As enBrailleContext
                ' Technical context wins over uncontracted when both flags are set, the same order
                ' used in currentFavourite and SetWritingCulture.
                If Me.NonLiteraryContext Then
                    LB = enBrailleContext.TechnicalContext
                ElseIf Me.UncontractedContext Then
                    LB = enBrailleContext.UncontractedContext
                Else
                    LB = enBrailleContext.NormalContext
                End If
                Dim defaultBrailleCode As BrailleCodeObject
                Dim purpose As enBraillePurposes
                ' The reading code is used when the settings ask for it at edit start, when the
                ' box is read-only, or when a reading code is already known. Otherwise the writing
                ' code sets the culture, and SetCulture records its result as the writing code.
                If DefaultBrailleCodes.settings.SetReadingCodeInitiallyForEditing OrElse Me.ReadOnly OrElse Me.readingBrailleCode IsNot Nothing Then
                    defaultBrailleCode = Me.readingBrailleCode
                    purpose = enBraillePurposes.forReading
                Else
                    defaultBrailleCode = Me.writingBrailleCode
                    purpose = enBraillePurposes.forWriting
                End If
                Me.SetCulture(defaultBrailleCode, purpose, LB)
                ' Whatever SetCulture settled on becomes the reading code, even when the purpose
                ' was writing.
                Me.readingBrailleCode = Me.CurrentBrailleCodeObject
            End If
        End Sub
#End Region

#Region "Setting Writing Culture"
        ''' <summary>
        ''' Puts the box into the culture used for writing. DetermineOnly picks the codes without
        ''' touching the text or InputInProgress; clearsSelection plus an empty box lets SetCulture
        ''' ignore the existing text when choosing a default. charInvolved is the typed character,
        ''' with Nothing meaning none. Returns True except after a computer-braille check, when it
        ''' reports whether the culture's context flipped.
        ''' </summary>
        Friend Function SetWritingCulture(Optional ByVal DetermineOnly As Boolean = False, Optional ByVal clearsSelection As Boolean = False, Optional ByVal context As enBrailleContext = enBrailleContext.NormalContext, Optional ByVal charInvolved As Char = Nothing) As Boolean

            ' Whitespace-only text counts as empty, because VB compares a string with Nothing as
            ' with an empty string; a selection covering the whole text also counts, since typing
            ' would replace it.
            Dim textBoxEmpty As Boolean = MyBase.Text.Length = 0 Or (MyBase.SelectionStart = 0 And MyBase.SelectionLength = MyBase.Text.Length) Or MyBase.Text.TrimStart = Nothing

            ' With nothing to keep and no popup choice, the writing code is forgotten so a new
            ' default is chosen for the fresh text.
            If textBoxEmpty AndAlso Me.brlCodeControl.Permanence = enBrlCodeControl.None Then
                Me.writingBrailleCode = Nothing
            End If
            If Me.writingBrailleCode Is Nothing AndAlso context = enBrailleContext.NormalContext Then
                If Me.NonLiteraryContext Then
                    context = enBrailleContext.TechnicalContext
                ElseIf Me.UncontractedContext Then
                    context = enBrailleContext.UncontractedContext
                End If
            End If

            Dim checkComputerBrailleContext As Boolean = False
            ' Char Nothing is Chr(0), so a default charInvolved skips this check. Example: typing
            ' "a" with ComputerBrailleContext while the box shows braille sets the flag and
            ' discards the writing code so SetCulture picks a fresh default; the result is then
            ' True only if CultureID is print afterwards.
            If charInvolved <> Nothing AndAlso Not Char.IsWhiteSpace(charInvolved) Then
                If (context <> enBrailleContext.ComputerBrailleContext AndAlso Me.CultureID.Context = enContext.print) OrElse (context = enBrailleContext.ComputerBrailleContext AndAlso Me.CultureID.Context = enContext.braille) Then
                    checkComputerBrailleContext = True
                End If
            End If
            ' SetCulture runs when that check is pending, when no input is under way yet, or when
            ' no writing code is known; during ongoing input with a known code nothing changes.
            If checkComputerBrailleContext OrElse Not Me.InputInProgress OrElse Me.writingBrailleCode Is Nothing Then
                Dim brlD As BrailleCodeObject = Me.writingBrailleCode
                If checkComputerBrailleContext Then brlD = Nothing
                Me.SetCulture(brlD, enBraillePurposes.forWriting, context, textBoxEmpty And clearsSelection, DetermineOnly)
                ' Input counts as started after any call without DetermineOnly, even when
                ' SetCulture changed nothing.
                If Not DetermineOnly Then Me.InputInProgress = True
            End If

            If checkComputerBrailleContext Then
                Return (context <> enBrailleContext.ComputerBrailleContext AndAlso Me.CultureID.Context = enContext.braille) OrElse (context = enBrailleContext.ComputerBrailleContext AndAlso Me.CultureID.Context = enContext.print)
            Else
                Return True
            End If

        End Function

        Friend ReadOnly Property WritingCulture() As BrailleCultureID
            Get
                ' Fills in the writing code with a determine-only pass when none is known, leaving
                ' the text unchanged.
                If Me.writingBrailleCode Is Nothing Then SetWritingCulture(True)
                Return writingBrailleCode.BrlCuID
            End Get
        End Property

        Private techWarningGiven As Boolean
        ''' <summary>
        ''' Returns the writing code to warn about when warnings are not suppressed, the setting is
        ''' None or Software, and the writing code differs from defBrlCode; otherwise it returns
        ''' Nothing. While editing, the warning is given once until the next focus clears
        ''' techWarningGiven; a non-editing call returns the code each time and marks it given.
        ''' </summary>
        Friend Function GiveTechnicalBrailleWarning(ByVal onEditing As Boolean, ByVal defBrlCode As BrailleCodeObject) As BrailleCodeObject
            If Not Me.SupressBrailleCodeWarning AndAlso Me.brlCodeControl.warningOK AndAlso Me.writingBrailleCode <> defBrlCode Then
                If onEditing AndAlso Me.techWarningGiven Then
                    Return Nothing
                Else
                    Me.techWarningGiven = True
                    Return Me.writingBrailleCode
                End If
            End If
            Return Nothing
        End Function

        Public ReadOnly Property InputDotWidth() As enDotWidths
            Get
                ' Eight-dot width is reported until a writing code is known.
                If Me.writingBrailleCode Is Nothing Then
                    Return enDotWidths.Dots8
                Else
                    Return Me.writingBrailleCode.DotWidth
                End If
            End Get
        End Property
#End Region

#End Region

        ''' <summary>
        ''' Raised by SetCulture while it swaps the base text between print and braille, so
        ''' OnTextChanged listeners do not see the conversion as an edit.
        ''' </summary>
        Private contractingText As Boolean

        Protected Overloads Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            If Not Me.contractingText Then MyBase.OnTextChanged(e)
        End Sub


        ''' <summary>
        ''' Converts the box's text into the culture of newBrailleCode, choosing a default when none
        ''' is given or it does not suit the text; newBrailleCode is ByRef, so the chosen code flows
        ''' back to the caller. The first conversion saves the text as originalText, and every later
        ''' one starts from it, so repeated switches do not pile up translation losses.
        ''' DetermineOnly chooses and records the code without changing text or CultureID.
        ''' </summary>
        Private Overloads Sub SetCulture(ByRef newBrailleCode As BrailleCodeObject, ByVal purpose As enBraillePurposes, Optional ByVal context As enBrailleContext = enBrailleContext.NormalContext, Optional ByVal IgnoreExistingText As Boolean = False, Optional ByVal DetermineOnly As Boolean = False)
            'does not assign reading or writing Braille Code

            Dim cultureSet As Boolean = False
            ' Already in this culture: nothing to convert, and the code is only recorded below.
            If newBrailleCode IsNot Nothing AndAlso Me.CultureID = newBrailleCode.BrlCuID Then
                cultureSet = True
            Else
                If Me.originalText Is Nothing Then Me.originalText = New BrailleString(MyBase.Text, Me.CultureID)

                ' Selection is captured through the shadowed properties, in print positions, and
                ' restored the same way after CultureID changes, so it lands on the matching place
                ' in the new layout. A caret or selection reaching the end is pinned to the new
                ' end instead, since contraction changes lengths.
                Dim selStart As Integer = Me.SelectionStart
                Dim selLength As Integer = Me.SelectionLength
                Dim atEnd As Boolean = MyBase.SelectionStart >= MyBase.Text.Length
                Dim selectionContainsEnd As Boolean = MyBase.SelectionStart + MyBase.SelectionLength >= MyBase.Text.Length
                Dim tempModified As Boolean = Me.Modified
                Dim dontDetermineNewBrailleCode As Boolean
                Dim theOriginalText As BrailleString
                If Me.originalText IsNot Nothing Then
                    theOriginalText = Me.originalText
                Else
                    theOriginalText = New BrailleString(MyBase.Text, Me.CultureID)
                End If
                Dim newText As BrailleString

                dontDetermineNewBrailleCode = True
                ' Print source: a missing or unsuitable code is replaced by a forward default for
                ' the text's LCID, and the text is offered to that search only when neither
                ' DetermineOnly nor IgnoreExistingText is set.
                If theOriginalText.Context = enContext.print Then
                    If newBrailleCode Is Nothing OrElse Not newBrailleCode.IsSuitableForString(theOriginalText.content, purpose) Then
                        Dim bS As BrailleString
                        If DetermineOnly OrElse IgnoreExistingText Then bS = Nothing Else bS = theOriginalText
                        newBrailleCode = BrailleServices.FindGeneralDefault(purpose, theOriginalText.LCID, bS, context, enTranslationDirection.forwards)
                    End If
                    ' A braille target contracts the print text; a print target keeps it and only
                    ' relabels the culture.
                    If newBrailleCode.Context = enContext.braille Then
                        newText = newBrailleCode.Contract(theOriginalText.content, False)
                    Else
                        newText = theOriginalText
                        newText.BrlCuID = newBrailleCode.BrlCuID
                    End If
                Else
                    ' Braille source: a back-translation code for its own culture is needed to
                    ' read it, and without one the method leaves everything unchanged.
                    Dim brlCd As BrailleCodeObject = BrailleServices.FindSpecificDefault(purpose, enTranslationDirection.back, theOriginalText.BrlCuID)
                    If brlCd Is Nothing Then Exit Sub
                    If newBrailleCode Is Nothing Then
                        Dim bS As BrailleString
                        If DetermineOnly OrElse IgnoreExistingText Then bS = Nothing Else bS = theOriginalText
                        newBrailleCode = BrailleServices.FindGeneralDefault(purpose, theOriginalText.LCID, bS, context, enTranslationDirection.back)
                    End If
                    If newBrailleCode.Context = enContext.print Then
                        newText = brlCd.Decontract(theOriginalText.content)
                    Else
                        ' A different braille code is reached through print: decontract with the
                        ' source code, then contract with the target if the decontraction yielded
                        ' print.
                        If newBrailleCode.BrlCuID <> theOriginalText.BrlCuID Then
                            newText = brlCd.Decontract(theOriginalText.content)
                            If newText.Context = enContext.print Then
                                newText = newBrailleCode.Contract(newText.content, False)
                            End If
                        Else
                            newText = theOriginalText
                        End If
                    End If
                End If
                ' If the produced text does not carry the target culture, for example a
                ' decontraction that stayed braille, nothing is applied or recorded.
                If newText.BrlCuID = newBrailleCode.BrlCuID Then
                    cultureSet = True
                    If Not DetermineOnly Then
                        Me.contractingText = True
                        Me.CultureID = newText.BrlCuID
                        MyBase.Text = newText.content
                        If atEnd Then MyBase.SelectionStart = MyBase.Text.Length Else Me.SelectionStart = selStart
                        If selectionContainsEnd Then MyBase.SelectionLength = MyBase.Text.Length - MyBase.SelectionStart Else Me.SelectionLength = selLength
                        ' Restoring Modified keeps the conversion from counting as a user edit.
                        Me.Modified = tempModified
                        Me.contractingText = False
                    End If
                End If
            End If
            If cultureSet Then
                Me.CurrentBrailleCodeObject = newBrailleCode
                If purpose = enBraillePurposes.forReading Then
                    Me.readingBrailleCode = newBrailleCode
                ElseIf purpose = enBraillePurposes.forWriting Then
                    Me.writingBrailleCode = newBrailleCode
                End If
            End If
        End Sub

#Region "Contraction/Decontraction"
        ''' <summary>
        ''' Print culture passes the string through; braille with no current code found yields an
        ''' empty string.
        ''' </summary>
        Friend Function Decontract(ByVal s As String) As String
            If Me.CultureID.Context = enContext.print Then
                Return s
            ElseIf Me.CurrentBrailleCodeObject IsNot Nothing Then
                Return CurrentBrailleCodeObject.Decontract(s)
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Decontracts the base text with the current code and fills the ByRef arrays. As the
        ''' selection properties use them, OutputPositions maps a base index to a print index and
        ''' InputPositions maps a print index back. Without a code an empty print-version string is
        ''' returned.
        ''' </summary>
        Friend Function DecontractWithIndexes(Optional ByRef OutputPositions() As Integer = Nothing, Optional ByRef InputPositions() As Integer = Nothing, Optional ByRef CursorPosition As Integer = Nothing, Optional ByRef TypeForm() As Byte = Nothing, Optional ByVal Mode As Integer = 0) As BrailleString
            If Me.CurrentBrailleCodeObject IsNot Nothing Then
                Return Me.CurrentBrailleCodeObject.DecontractWithIndexes(MyBase.Text, Me.CultureID, OutputPositions, InputPositions, CursorPosition, TypeForm, Mode)
            Else
                Return New BrailleString("", Me.CultureID.PrintVersion)
            End If
        End Function


#End Region

#End Region

#Region "Reading and Writing private variables"
#Region "Defaults"
        Friend Property CurrentBrailleCodeObject() As BrailleCodeObject
            Get
                ' Lazily filled with the back-translation writing default for the current
                ' CultureID and cached until set to Nothing, as resetBrailleSettings does.
                If Me._currentBrailleCode Is Nothing Then
                    Me._currentBrailleCode = BrailleServices.FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.back, Me.CultureID)
                End If
                Return Me._currentBrailleCode
            End Get
            Set(ByVal Value As BrailleCodeObject)
                Me._currentBrailleCode = Value
            End Set
        End Property
        Private _currentBrailleCode As BrailleCodeObject

        ''' <summary>
        ''' Codes for showing the text and for typing into it; Nothing lets SetReadingCulture or
        ''' SetWritingCulture choose a default on next use.
        ''' </summary>
        Private readingBrailleCode As BrailleCodeObject
        Private writingBrailleCode As BrailleCodeObject

#End Region

        Friend InputInProgress As Boolean  'In the present TextBox interaction, a Input in the Braille Code defined above is in progress


#Region "Text Box Text"
        Public ReadOnly Property TextLength() As Integer
            Get
                Return Me.Text.Length
            End Get
        End Property

        ''' <summary>
        ''' Text as it was before the first SetCulture conversion; Nothing again once new text is
        ''' set or ptbModified is assigned.
        ''' </summary>
        Private originalText As BrailleString
        ''' <summary>
        ''' Last value passed to the Text setter, stored even when the setter then leaves the box
        ''' unchanged.
        ''' </summary>
        Private origText As String = ""

        Public Shadows Property Text() As String
            Get
                ' Returns print: the base text in print culture, else the saved print original if
                ' there is one, else the decontracted base text.
                If Me.CultureID.Context = enContext.print Then
                    Return MyBase.Text
                ElseIf Me.originalText IsNot Nothing AndAlso Me.originalText.Context = enContext.print Then
                    Return Me.originalText.content
                Else
                    Return Me.Decontract(MyBase.Text)
                End If
            End Get
            Set(ByVal Value As String)
                origText = Value
                ' Setting the same text while formReaderTextBox blocks culture resets leaves the
                ' current braille state alone.
                If formReaderTextBox IsNot Nothing AndAlso formReaderTextBox.brailleCultureResetBlocked AndAlso Value = Me.Text Then Exit Property
                ' Assigning the print text already saved as original does nothing, so a braille
                ' display stays; any other value resets culture and codes and loads it as print.
                If Me.originalText IsNot Nothing AndAlso Me.originalText.Context = enContext.print AndAlso Me.originalText.content = Value Then
                Else
                    Me.ptbModified = False
                    If Me.UseReadingVoiceForContent Then
                        Me.CultureID = New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode)
                    Else
                        Me.CultureID = New BrailleCultureID(BrailleServices.SystemLCID, enBrailleCodes.unicode)
                    End If
                    Me.resetBrailleSettings()
                    Me.originalText = Nothing
                    MyBase.Text = Value
                End If
            End Set
        End Property

        Public Property LCID() As Integer
            Get
                Return Me.CultureID.LCID
            End Get
            Set(ByVal Value As Integer)
                ' Selects a unicode print culture for the given LCID, turns off the content-voice
                ' culture and clears the chosen codes.
                Me.CultureID = New BrailleCultureID(Value, enBrailleCodes.unicode)
                Me.UseReadingVoiceForContent = False
                resetBrailleSettings()
            End Set
        End Property

        Friend Function TextForBrlDisplay(ByVal contents As String) As String
            ' Print content is contracted with the current code for display; content already in
            ' braille is returned as given.
            If Me.CultureID.Context = enContext.print AndAlso Me.CurrentBrailleCodeObject IsNot Nothing Then
                Return Me.CurrentBrailleCodeObject.Contract(contents, True)
            Else
                Return contents
            End If
        End Function

        ''' <summary>
        ''' The getter wraps the raw base text with the current culture. The setter loads content
        ''' directly in its own culture, clears both context flags, marks the codes as Software so
        ''' the next reset clears them, and picks default reading and writing codes for that
        ''' culture.
        ''' </summary>
        Public Property BrailleText() As BrailleString
            Get
                Return New BrailleString(MyBase.Text, Me.CultureID)
            End Get
            Set(ByVal Value As BrailleString)
                Me.CultureID = Value.BrlCuID
                Me.UseReadingVoiceForContent = False
                Me.UncontractedContext = False
                Me.NonLiteraryContext = False
                resetBrailleSettings()
                brlCodeControl.SetSoftware()
                Me.readingBrailleCode = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.back, Me.CultureID)
                Me.writingBrailleCode = BrailleServices.FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.back, Me.CultureID)

                Me.originalText = Nothing
                Me.ptbModified = False
                MyBase.Text = Value.content
            End Set
        End Property

        Public Overloads Property SelectionStart() As Integer
            Get
                Dim copySelection As Integer = MyBase.SelectionStart
                ' Position 0 maps to 0 without decontracting. Example: if base index 3 corresponds
                ' to print index 6, outPos(3) is 6 and 6 is returned.
                If Me.CultureID.Context = enContext.print OrElse copySelection = 0 Then
                    Return copySelection
                Else
                    Dim outPos() As Integer = Nothing
                    Me.DecontractWithIndexes(outPos, Nothing, Nothing, Nothing, 0)
                    If outPos Is Nothing Then Return copySelection Else Return outPos(MyBase.SelectionStart)
                End If
            End Get
            Set(ByVal Value As Integer)
                If Me.CultureID.Context = enContext.print OrElse Value = 0 Then
                    MyBase.SelectionStart = Value
                Else
                    Dim outPos() As Integer = Nothing
                    ' The setter requests InputPositions, held in the local named outPos, to turn
                    ' a print position into a base position.
                    Me.DecontractWithIndexes(Nothing, outPos, Nothing, Nothing, 0)
                    If outPos Is Nothing Then MyBase.SelectionStart = Value Else MyBase.SelectionStart = outPos(Value)
                End If
            End Set
        End Property

        Public Overloads Property SelectionLength() As Integer
            Get
                Dim copySelectionLength As Integer = MyBase.SelectionLength
                If Me.CultureID.Context = enContext.print OrElse copySelectionLength = 0 Then
                    Return copySelectionLength
                Else
                    Dim outPos() As Integer = Nothing
                    Me.DecontractWithIndexes(outPos, Nothing, Nothing, Nothing, 0)
                    If outPos Is Nothing Then
                        Return MyBase.SelectionLength
                    Else
                        ' Print length is the difference of the mapped ends: a base selection from
                        ' 2 of length 3 with outPos(2)=4 and outPos(5)=9 gives 5.
                        Return outPos(MyBase.SelectionStart + MyBase.SelectionLength) - outPos(MyBase.SelectionStart)
                    End If
                End If
            End Get
            Set(ByVal Value As Integer)
                If Me.CultureID.Context = enContext.print OrElse Value = 0 Then
                    MyBase.SelectionLength = Value
                Else
                    Dim outPos() As Integer = Nothing
                    Dim inPos() As Integer = Nothing
                    Me.DecontractWithIndexes(outPos, inPos, Nothing, Nothing, 0)
                    If outPos Is Nothing OrElse inPos Is Nothing Then
                        MyBase.SelectionLength = Value
                    Else
                        ' Converting back: base start 2 maps to print 4, a length of 5 reaches
                        ' print 9, and inPos(9) minus 2 becomes the base length.
                        MyBase.SelectionLength = inPos(outPos(MyBase.SelectionStart) + Value) - MyBase.SelectionStart
                    End If
                End If
            End Set
        End Property

        Public Overloads Property SelectedText() As String
            Get
                If Me.CultureID.Context = enContext.print Then
                    Return MyBase.SelectedText
                Else
                    Dim outPos() As Integer = Nothing
                    Dim s As String = Me.DecontractWithIndexes(outPos)
                    If outPos Is Nothing Then
                        Return MyBase.SelectedText
                    Else
                        ' The selection is cut from the decontracted text using the mapped start
                        ' and end.
                        Dim vstart As Integer = outPos(MyBase.SelectionStart)
                        Dim vlen As Integer = outPos(MyBase.SelectionStart + MyBase.SelectionLength) - vstart
                        Return s.Substring(vstart, vlen)
                    End If
                End If
            End Get
            Set(ByVal Value As String)
                If Me.CultureID.Context = enContext.print Then
                    MyBase.SelectedText = Value
                Else
                    Dim outPos() As Integer = Nothing
                    Dim s As String = Me.DecontractWithIndexes(outPos)
                    If outPos Is Nothing Then
                        MyBase.SelectedText = Value
                    Else
                        Dim vstart As Integer = outPos(MyBase.SelectionStart)
                        Dim vlen As Integer = outPos(MyBase.SelectionStart + MyBase.SelectionLength) - vstart
                        ' The replacement is spliced into the full print text and assigned through
                        ' Text, which resets the culture, so the box then shows print.
                        s = s.Remove(vstart, vlen)
                        s = s.Insert(vstart, Value)
                        Me.Text = s
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raw base-control position with no mapping, for callers working on the displayed braille.
        ''' </summary>
        Public Property BrailleSelectionStart() As Integer
            Get
                Return MyBase.SelectionStart
            End Get

            Set(ByVal Value As Integer)
                MyBase.SelectionStart = Value
            End Set
        End Property
        Public Property BrailleSelectionLength() As Integer
            Get
                Return MyBase.SelectionLength
            End Get

            Set(ByVal Value As Integer)
                MyBase.SelectionLength = Value
            End Set
        End Property
        Public Property BrailleSelectedText() As String
            Get
                Return MyBase.SelectedText
            End Get

            Set(ByVal Value As String)
                MyBase.SelectedText = Value
            End Set
        End Property

#End Region
#End Region

#Region "brlCodeControl"
        ''' <summary>
        ''' Holds how the current codes were chosen and what resetBrailleSettings restores, one
        ''' instance per box.
        ''' </summary>
        Private brlCodeControl As New clsBrlCodeControl

#End Region

#Region "NonLiteraryContext"
        Private _NonLiteraryContext As Boolean = False
        <System.ComponentModel.DefaultValue(False)> _
        Public Property NonLiteraryContext() As Boolean
            Get
                Return Me._NonLiteraryContext
            End Get
            Set(ByVal Value As Boolean)
                Me._NonLiteraryContext = Value
            End Set
        End Property

#End Region

#Region "UncontractedContext"
        Private _UncontractedContext As Boolean = False
        <System.ComponentModel.DefaultValue(False)> _
        Public Property UncontractedContext() As Boolean
            Get
                Return Me._UncontractedContext
            End Get
            Set(ByVal Value As Boolean)
                Me._UncontractedContext = Value
            End Set
        End Property

#End Region

#Region "AllowBrailleCodeChanges"
        Private _AllowBrailleCodeChanges As Boolean = True
        <System.ComponentModel.DefaultValue(True)> _
        Public Property AllowBrailleCodeChanges() As Boolean
            Get
                Return Me._AllowBrailleCodeChanges
            End Get
            Set(ByVal Value As Boolean)
                Me._AllowBrailleCodeChanges = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' None means codes chosen automatically; Temporary is a popup choice cleared on the next
        ''' reset; Permanent is restored on each reset; Software comes from the BrailleText setter
        ''' and is cleared on the next reset.
        ''' </summary>
        Private Enum enBrlCodeControl
            None
            Temporary
            Permanent
            Software
        End Enum
        Private Class clsBrlCodeControl
            Private brlCodeControlSetting As enBrlCodeControl = enBrlCodeControl.None
            Public permanentFavourite As FavouritesItem
            Public permanentReadingBrailleCode As BrailleCodeObject
            Public permanentWritingBrailleCode As BrailleCodeObject

            Public ReadOnly Property warningOK() As Boolean
                Get
                    ' Technical warnings are allowed only when the codes were not fixed through
                    ' the popup.
                    Return Me.brlCodeControlSetting = enBrlCodeControl.None OrElse Me.brlCodeControlSetting = enBrlCodeControl.Software
                End Get
            End Property

            Public ReadOnly Property Permanence() As enBrlCodeControl
                Get
                    Return Me.brlCodeControlSetting
                End Get
            End Property
            Public Sub SetNone()
                Me.brlCodeControlSetting = enBrlCodeControl.None
                Me.permanentFavourite = Nothing
                Me.permanentReadingBrailleCode = Nothing
                Me.permanentWritingBrailleCode = Nothing
            End Sub
            Public Sub SetTemporary()
                Me.brlCodeControlSetting = enBrlCodeControl.Temporary
                Me.permanentFavourite = Nothing
                Me.permanentReadingBrailleCode = Nothing
                Me.permanentWritingBrailleCode = Nothing
            End Sub
            Public Sub SetSoftware()
                Me.brlCodeControlSetting = enBrlCodeControl.Software
                Me.permanentFavourite = Nothing
                Me.permanentReadingBrailleCode = Nothing
                Me.permanentWritingBrailleCode = Nothing
            End Sub
            ''' <summary>
            ''' A favourite is kept and its codes are read at reset time; without one the two codes
            ''' themselves are stored.
            ''' </summary>
            Public Sub SetPermanent(ByVal favourite As FavouritesItem, ByVal readingBrailleCode As BrailleCodeObject, ByVal writingBrailleCode As BrailleCodeObject)
                Me.brlCodeControlSetting = enBrlCodeControl.Permanent
                Me.permanentFavourite = favourite
                If Me.permanentFavourite Is Nothing Then
                    Me.permanentReadingBrailleCode = readingBrailleCode
                    Me.permanentWritingBrailleCode = writingBrailleCode
                Else
                    Me.permanentReadingBrailleCode = Nothing
                    Me.permanentWritingBrailleCode = Nothing
                End If
            End Sub
            ''' <summary>
            ''' Permanent restores from the favourite or from the stored codes; any other state
            ''' returns to None and clears the box's codes and favourite.
            ''' </summary>
            Public Sub resetBrailleSettings(ByVal tb As TextBox)
                If Me.Permanence = enBrlCodeControl.Permanent Then
                    If Me.permanentFavourite IsNot Nothing Then
                        tb.readingBrailleCode = Me.permanentFavourite.readingBrailleCode
                        tb.writingBrailleCode = Me.permanentFavourite.writingBrailleCode
                        If BrailleServices.Favourites.Contains(Me.permanentFavourite) Then
                            tb.currentFavourite = Me.permanentFavourite
                        Else
                            ' A favourite no longer in BrailleServices.Favourites becomes a
                            ' permanent setting of its last codes, so the choice survives its
                            ' removal.
                            Me.SetPermanent(Nothing, tb.readingBrailleCode, tb.writingBrailleCode)
                        End If
                    Else
                        tb.currentFavourite = Nothing
                        tb.readingBrailleCode = Me.permanentReadingBrailleCode
                        tb.writingBrailleCode = Me.permanentWritingBrailleCode
                    End If
                Else
                    Me.SetNone()
                    tb.currentFavourite = Nothing
                    tb.readingBrailleCode = Nothing
                    tb.writingBrailleCode = Nothing
                End If
            End Sub


        End Class
    End Class


End Namespace
