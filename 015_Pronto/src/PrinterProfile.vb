' Edits printer profiles in a dialog and keeps the shared list of profiles stored in an XML
' user-data file, one numbered section per profile. Show gives the form a working clone of a
' profile (or a new one), the controls edit that clone, and OK validates it, swaps it into the
' shared list, rewrites every section and raises onChangedProfile. The nested rule class parses
' translation lines of the form "[>=N ]in = out" into raw strings through decode. Profile applies
' those rules in translateToken and keeps them both as a rule list and as CR-separated text, which
' is what gets stored and what clone re-parses.
Option Explicit
Option Strict

Imports System.Text
Imports System.Xml
Imports Pronto.StandardDialogs
Imports Pronto.FormReader

Friend Class PrinterProfile
    ''' <summary>
    ''' Shared list of all profiles; a profile's position here decides its section number when
    ''' SaveProfiles writes them.
    ''' </summary>
    Friend Shared Profiles As New List(Of PrinterProfile.Profile)

#Region "New/New"

    ''' <summary>
    ''' Runs the designer initialisation first, so the controls exist before MyNew localizes them
    ''' from the given XML file.
    ''' </summary>
    Public Sub New(ByVal XMLFile As String)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        MyNew(XMLFile)

    End Sub

    Public Shared Function XMLFilename() As String

        ' The one user-data file that every read, write and section removal for profiles goes to.
        Return "PrinterProfiles.xml"

    End Function

    Public Shared Function XMLSection(ByVal i As Integer) As String

        ' Sections are numbered from 1 by the callers, e.g. 3 gives "profile_3"; ReadProfiles
        ' depends on the numbers having no gaps.
        Return "profile_" & i.ToString

    End Function

#End Region

#Region "Conversion of PCL Control Codes"

    'convert strings such as "a" "^b" "a ^c^d x e^fg" "x soh xstx" to its binary string counterpart with
    'the according control-codes...
    Friend Shared Function decode(ByVal str As String, Optional ByRef invalidToken As String = Nothing) As String
        'decode the string...
        Dim buf As String = ""

        ' Resetting here lets callers treat an empty invalidToken as "every token was valid"; the
        ' test below keeps only the first bad token.
        invalidToken = ""

        Dim num As Integer

        ' Tokens are separated by single spaces, e.g. "a ^c 65 esc" yields "a", chr 3, "A" and chr
        ' 27.
        For Each token As String In str.Split(" ".ToCharArray)
            token = token.Trim(" ".ToCharArray)
            ' A one-character token is always taken literally, so "7" adds the digit character,
            ' while "07" goes through IsNumber and adds code 7.
            If token.Length = 1 Then
                buf &= token
            ElseIf IsNumber(token, num) Then
                ' A decimal token becomes the character with that code, so "27" gives the same
                ' result as "esc".
                buf &= ChrW(num)
            ElseIf IsCode(token, num) Then
                buf &= ChrW(num)
            Else
                ' Only the first unrecognised token is reported; the following ones are dropped
                ' silently and do not reach the output either.
                If invalidToken IsNot Nothing AndAlso invalidToken = "" Then
                    invalidToken = token
                End If
            End If
        Next

        Return buf
    End Function

    ''' <summary>
    ''' Parses an unsigned decimal string, e.g. "300" gives 300; any non-digit makes it fail.
    ''' </summary>
    Private Shared Function IsNumber(ByVal s As String, ByRef num As Integer) As Boolean
        num = 0
        For Each c As Char In s
            If Char.IsDigit(c) Then
                num = 10 * num + AscW(c) - AscW("0"c)
                ' Stops as soon as the running value passes 65535, so ChrW in decode only ever
                ' receives a valid character code.
                If num > AscW(Char.MaxValue) Then Return False
            Else
                Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function IsCode(ByVal s As String, ByRef num As Integer) As Boolean
        ' Matching is case-insensitive, so "ESC", "Esc" and "esc" all give 27; the caret forms
        ' follow the Ctrl-letter layout, where "^A" is 1 and "^[" is 27.
        Select Case s.ToLower
            Case "nul"
                num = 0
            Case "^a", "soh"
                num = 1
            Case "^b", "stx"
                num = 2
            Case "^c", "etx"
                num = 3
            Case "^d", "eot"
                num = 4
            Case "^e", "enq"
                num = 5
            Case "^f", "ack"
                num = 6
            Case "^g", "bel", "bell"
                num = 7
            Case "^h", "bs", "back", "backspace"
                num = 8
            Case "^i", "ht"
                num = 9
            Case "^j", "lf"
                num = 10
            Case "^k", "vt"
                num = 11
            Case "^l", "ff"
                num = 12
            Case "^m", "cr"
                num = 13
            Case "^n", "so"
                num = 14
            Case "^o", "si"
                num = 15
            Case "^p", "dle"
                num = 16
            Case "^q", "dc1"
                num = 17
            Case "^r", "dc2", "xon"
                num = 18
            Case "^s", "dc3", "xoff"
                num = 19
            Case "^t", "dc4"
                num = 20
            Case "^u", "nak"
                num = 21
            Case "^v", "syn"
                num = 22
            Case "^w", "etb"
                num = 23
            Case "^x", "can"
                num = 24
            Case "^y", "em"
                num = 25
            Case "^z", "eof", "sub"
                num = 26
            Case "^[", "esc"
                num = 27
            Case "^\", "is4", "fs"
                num = 28
            Case "^]", "is3", "gs"
                num = 29
            Case "^^", "is2", "rs"
                num = 30
            Case "^_", "is1", "us"
                num = 31
            Case "sp", "spc", "space"
                num = 32
            ' These named tokens stand for "<", "=" and ">", which encodeTxt writes as "eq" and
            ' "gt" so those characters never appear bare in a rule's text.
            Case "lt"
                num = 60
            Case "eq"
                num = 61
            Case "gt"
                num = 62
            Case "del", "delete"
                num = 127
            Case Else
                Return False
        End Select
        Return True
    End Function

#End Region

#Region "Events"

    'raised when a profile has been saved:
    Public Event onChangedProfile(ByVal p As Profile)

#End Region

#Region "Windows Form Designer generated code "

    Protected WithEvents FormReader As FormReader
    Friend WithEvents frmSequence As PrinterSequence

    Private Sub MyNew(ByVal XMLFile As String)

        ' FormReader handles localization of the control texts and wires BtOK and Btcancel to the
        ' Enter and Escape keys.
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls(XMLFile, Nothing)
        FormReader.SetDefaultButton(Me.BtOK)
        FormReader.SetCancelButton(Me.Btcancel)

        ' The rule-editing dialog is created once and reused; it works on the same working profile
        ' p and reports back through onChangedSequence.
        frmSequence = New PrinterSequence(XMLFile)
    End Sub

#End Region

#Region "fill the Controls when the form is launched"

    ''' <summary>
    ''' The profile that was passed to Show; BtOK_Click finds its position in Profiles through it,
    ''' and Nothing means a new profile is added.
    ''' </summary>
    Dim p_orig As Profile = Nothing

    ''' <summary>
    ''' Working copy that all controls and rule edits act on; the stored profile stays untouched
    ''' until OK, and Cancel simply discards it.
    ''' </summary>
    Dim p As Profile = Nothing

    Public Overloads Sub Show(ByVal profile As Profile)
        'remember the profile to work with...
        p_orig = profile

        'copy the values...
        If profile Is Nothing Then
            ' A new profile starts with the field defaults declared in Profile.
            p = New Profile


        Else
            ' clone also rebuilds the rule list, so moving, adding or removing rules in the dialog
            ' never changes the original's list.
            p = profile.clone

        End If

        'fill the listboxes...
        fillCodepages(p.Codepage)

        'fill the fields...
        fillControls(0)
        ' Runs after the controls are filled because the enabled state depends on the selected
        ' type and on the selected rule.
        UpdateVisability()

        FormReader.SetInitialFocus(TB_Name)
        'set the first field to the focused one...

        'show the form, finally...
        MyBase.Show()

    End Sub

#End Region

#Region "Load/Save"

    ''' <summary>
    ''' Writes the profiles to sections 1..n in list order, then removes n+1, n+2 and so on until a
    ''' removal fails. For example, going from 3 profiles to 2 writes 1 and 2, removes 3 and stops
    ''' at 4, so ReadProfiles cannot pick up a leftover section.
    ''' </summary>
    Public Shared Sub SaveProfiles()
        Dim i As Integer = 1
        For Each p As Profile In PrinterProfile.Profiles
            p.writeXML(XMLSection(i))
            i += 1
        Next
        While FormReader.RemoveUserDataSection(XMLFilename, XMLSection(i))
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads sections 1, 2, 3 and so on until readXML returns Nothing, which makes the first
    ''' missing number the end of the list.
    ''' </summary>
    Public Shared Sub ReadProfiles()
        Profiles.Clear()
        Dim i As Integer = 1
        Dim p As Profile
        Do
            p = Profile.readXML(XMLSection(i))
            If p Is Nothing Then Exit Do
            PrinterProfile.Profiles.Add(p)
            i += 1
        Loop
    End Sub

    ''' <summary>
    ''' Changing the type switches which group of controls is enabled.
    ''' </summary>
    Private Sub LB_Type_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Type.SelectedIndexChanged
        UpdateVisability()
    End Sub

#End Region

#Region "add/edit/remove translation-sequences"

    ''' <summary>
    ''' Index -1 tells the sequence dialog to create a new rule instead of editing an existing one.
    ''' </summary>
    Private Sub BT_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Add.Click
        'show the formPrinterSequence...
        frmSequence.Show(Me.p, -1)
    End Sub

    ''' <summary>
    ''' Passes the list index of the selected rule; it matches the index in p.Rules because
    ''' fillSequencies adds the rules in list order.
    ''' </summary>
    Private Sub BT_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Edit.Click
        'get current selected link, if none: do nothing
        Dim indx As Integer = Me.LB_SequenceTranslations.SelectedIndex

        'open the dialog to edit it...
        If indx >= 0 Then frmSequence.Show(Me.p, indx)

    End Sub

    ''' <summary>
    ''' Swaps the selected rule with the one above it; index 0 (already on top) and -1 (nothing
    ''' selected) are ignored.
    ''' </summary>
    Private Sub BT_MoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_MoveUp.Click
        'get selected item index
        Dim indx As Integer = Me.LB_SequenceTranslations.SelectedIndex

        'check validity of index
        If indx <= 0 Then Exit Sub

        '  exchange the links
        Dim r As rule = p.Rules(indx - 1)
        ' Rules are applied in list order by translateToken, so moving one up gives it priority
        ' over the rule it passes.
        p.Rules(indx - 1) = p.Rules(indx)
        p.Rules(indx) = r

        ' update the list
        frmSequ_onChangedSequence(indx - 1)
    End Sub

    ''' <summary>
    ''' After removal the same index is reselected, and fillSequencies clamps it; removing the last
    ''' of three rules (index 2) selects index 1.
    ''' </summary>
    Private Sub BT_Remove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Remove.Click
        'get selected sequence item

        Dim item As rule = selectedRule()

        'delete this item...
        If item IsNot Nothing Then
            ' The index is looked up again from the rule object, and it is also used afterwards to
            ' restore the selection.
            Dim indx As Integer = p.Rules.IndexOf(item)
            If indx >= 0 Then p.Rules.RemoveAt(indx)

            'show the items again...
            fillSequencies(indx)
            ' Edit, MoveUp and Remove depend on a selection, which may now be gone if the list
            ' became empty.
            UpdateVisability()

            'take the focus from the "remove"-Button
            Me.LB_SequenceTranslations.Focus()
        End If

    End Sub

#End Region

#Region "Button-Events"

    ''' <summary>
    ''' Validates the controls into p. On any error it focuses the offending field, shows a message
    ''' and returns with the form still open; otherwise it stores p and saves everything.
    ''' </summary>
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim invalidToken As String = ""

        ' 0 means valid; 1–6 name the first field that failed, in the order readControls checks
        ' them.
        Dim rc As Integer = readControls(invalidToken)

        If rc <> 0 Then
            Dim errtxt As String = ""

            Select Case rc
                Case 1
                    TB_SequenceBefore.Focus()
                    ' The localized message contains the placeholder "_TOKEN_", which is replaced
                    ' by the first token decode could not read.
                    errtxt = PrintText.str.Msg_InvalidToken.Replace("_TOKEN_", invalidToken)
                Case 2
                    TB_SequenceAfter.Focus()
                    errtxt = PrintText.str.Msg_InvalidToken.Replace("_TOKEN_", invalidToken)
                Case 3
                    TB_MarginLeft.Focus()
                    errtxt = PrintText.str.Msg_InvalidMargin
                Case 4
                    TB_MarginRight.Focus()
                    errtxt = PrintText.str.Msg_InvalidMargin
                Case 5
                    TB_MarginTop.Focus()
                    errtxt = PrintText.str.Msg_InvalidMargin
                Case 6
                    TB_MarginBottom.Focus()
                    errtxt = PrintText.str.Msg_InvalidMargin
            End Select

            MsgBox.ShowMessage(errtxt, MsgBox.enMessageType.error)

            Return
        End If

        'replace the profile if necessary...
        If p_orig Is Nothing Then
            ' A new profile goes to the end of the list and so gets the next section number.
            Profiles.Add(p)
        Else
            ' Replacing the original at the same index keeps its place and therefore its section
            ' number.
            Dim index As Integer = Profiles.IndexOf(p_orig)
            Profiles.RemoveAt(index)
            Profiles.Insert(index, p)
        End If

        ' Every profile is rewritten, not only the edited one, because section numbers follow list
        ' positions.
        SaveProfiles()

        'communicate the change...
        RaiseEvent onChangedProfile(p)

        'hide us...
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Only hides the form; the working copy p is dropped and neither Profiles nor the file is
    ''' changed.
    ''' </summary>
    Private Sub Btcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub

#End Region

#Region "reading/writing the controls"

    ''' <summary>
    ''' The list boxes take the stored integers as SelectedIndex values, so the profile stores list
    ''' positions rather than the shown values; selIndx is passed on to choose the selected rule.
    ''' </summary>
    Private Sub fillControls(ByVal selIndx As Integer)
        TB_Name.Text = p.Name
        LB_Type.SelectedIndex = p.Type
        LB_Interface.SelectedIndex = p.Intfc
        LB_Baud.SelectedIndex = p.Baud
        LB_Parity.SelectedIndex = p.Parity
        LB_Databits.SelectedIndex = p.Databits
        LB_Stopbits.SelectedIndex = p.Stopbits
        LB_Handshake.SelectedIndex = p.Handshake

        TB_SequenceBefore.Text = p.CtrBefore
        TB_SequenceAfter.Text = p.CtrAfter


        TB_MarginLeft.Text = p.MarginLeft.ToString
        TB_MarginRight.Text = p.MarginRight.ToString
        TB_MarginTop.Text = p.MarginTop.ToString
        TB_MarginBottom.Text = p.MarginBottom.ToString

        fillSequencies(selIndx)

    End Sub

    ''' <summary>
    ''' Pairs a code page number with the encoding's web name; ToString makes the list box show the
    ''' name while readControls reads back the number.
    ''' </summary>
    Private Class codepg
        Public ReadOnly num As Integer
        Public ReadOnly name As String
        Public Sub New(ByVal num As Integer, ByVal name As String)
            Me.num = num
            Me.name = name
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function

    End Class

    ''' <summary>
    ''' Offers a fixed set of code page identifiers and selects the one equal to cp; an identifier
    ''' never matches if the platform does not provide it.
    ''' </summary>
    Public Sub fillCodepages(ByVal cp As Integer)
        Dim allowedCodepages() As Integer = { _
            437, 708, 720, 737, 850, _
            852, 855, 857, 860, 862, _
            864, 866, 869, 1200, 1201, _
            1250, 1251, 1252, 1253, 1254, _
            1255, 1256, 20127, 20866, 21866, _
            28595, 28597, 65000, 65001 _
        }
        Dim enc As codepg
        Dim txt As System.Text.Encoding

        With LB_Codepage
            .BeginUpdate()
            .Items.Clear()
            For Each _num As Integer In allowedCodepages
                ' Encoding.GetEncoding throws for identifiers the runtime does not support; such
                ' entries are skipped, so the list can be shorter than the array.
                Try
                    txt = System.Text.Encoding.GetEncoding(_num)
                    If Not txt Is Nothing Then
                        enc = New codepg(txt.CodePage, txt.WebName)
                        .Items.Add(enc)
                        If _num = cp Then .SelectedItem = enc
                    End If
                Catch ex As Exception
                    'ignore this one...
                End Try
            Next
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the rule list box from p.Rules and selects selIndx after clamping it to the last
    ''' item.
    ''' </summary>
    Private Sub fillSequencies(ByVal selIndx As Integer)
        ' fills the listbox with the items from profile p
        With Me.LB_SequenceTranslations
            .BeginUpdate()
            .Items.Clear()
            For Each r As rule In p.Rules
                .Items.Add(r)
            Next
            ' An empty list makes selIndx -1, so nothing gets selected.
            If selIndx >= .Items.Count Then selIndx = .Items.Count - 1
            Try
                If selIndx >= 0 Then Me.LB_SequenceTranslations.SelectedIndex = selIndx
            Catch ex As Exception
                'hmm, how can we avoid an item which is too large?
            End Try
            .EndUpdate()
        End With
    End Sub

    ' transfers the values from the controls into the profile p
    ' return values: 
    ' 0: OK
    ' 1: type error for SequenceBefore
    ' 2: type error for SequenceAfter
    ' 3: left marging is not ot type "number 0..100"
    ' 4: right marging is not ot type "number 0..100"
    ' 5: top marging is not ot type "number 0..100"
    ' 6: bottom marging is not ot type "number 0..100"
    Private Function readControls(ByRef invalidToken As String) As Integer

        ' Fields are copied into p as they are checked, so an early return leaves the fields
        ' before the failing one already updated in p; only OK ever stores p.
        p.Name = TB_Name.Text.Trim
        p.Type = LB_Type.SelectedIndex
        p.Intfc = LB_Interface.SelectedIndex
        p.Baud = LB_Baud.SelectedIndex
        p.Parity = LB_Parity.SelectedIndex
        p.Databits = LB_Databits.SelectedIndex
        p.Stopbits = LB_Stopbits.SelectedIndex
        p.Handshake = LB_Handshake.SelectedIndex
        ' The list box holds codepg items, so the stored value is the code page number, not the
        ' position in the list.
        p.Codepage = CType(LB_Codepage.SelectedItem, codepg).num

        ' decode is called only to find an invalid token; its result is discarded and the profile
        ' keeps the trimmed source text, which is decoded again when it is used.
        invalidToken = ""
        decode(TB_SequenceBefore.Text, invalidToken)

        If invalidToken <> "" Then Return 1 ' invalid token in control-sequence before document

        ' Reached only when every token decoded, so an invalid sequence is never stored.
        p.CtrBefore = TB_SequenceBefore.Text.Trim

        decode(TB_SequenceAfter.Text, invalidToken)

        If invalidToken <> "" Then Return 2 ' invalid token in control-sequence after document

        p.CtrAfter = TB_SequenceAfter.Text.Trim

        ' Margins are checked left, right, top, bottom, and the first failure decides the return
        ' code.
        If Not getMargin(TB_MarginLeft, p.MarginLeft) Then Return 3 ' Margin-Left bad format

        If Not getMargin(TB_MarginRight, p.MarginRight) Then Return 4 ' Margin-Right bad format

        If Not getMargin(TB_MarginTop, p.MarginTop) Then Return 5 ' Margin-Top bad format

        If Not getMargin(TB_MarginBottom, p.MarginBottom) Then Return 6 ' Margin-Bottom bad format

        '  Ok, return 0...
        Return 0

    End Function

    ''' <summary>
    ''' Reads the leading digits of the trimmed text and accepts 0..100. "15mm" gives 15, "x5"
    ''' fails, "150" fails, and an empty box gives 0.
    ''' </summary>
    Private Function getMargin(ByVal tb As TextBox, ByRef target As Integer) As Boolean
        Dim num As Integer = 0
        Dim digs As Integer = 0
        For Each c As Char In tb.Text.Trim
            If Char.IsDigit(c) Then
                num = 10 * num + (AscW(c) - AscW("0"c))
                digs += 1
            Else
                ' Parsing stops at the first non-digit that follows a digit, so trailing text such
                ' as a unit is ignored.
                If digs > 0 Then Exit For
                Return False
            End If
        Next
        ' The result is written to target only when the value is in range, so a rejected margin
        ' leaves the profile's old value.
        If num < 0 Or num > 100 Then Return False
        target = num
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when the list is empty or nothing is selected, which UpdateVisability uses
    ''' to disable the selection buttons.
    ''' </summary>
    Private Function selectedRule() As rule
        If LB_SequenceTranslations.Items.Count <= 0 Then Return Nothing

        If LB_SequenceTranslations.SelectedIndex < 0 Then Return Nothing

        Return CType(LB_SequenceTranslations.SelectedItem, rule)
    End Function

#End Region

#Region "update visibility of controls"

    ''' <summary>
    ''' Type index 1 enables the interface, serial, code page and sequence controls and disables the
    ''' margin boxes; any other type does the reverse.
    ''' </summary>
    Private Sub UpdateVisability()
        Dim blue As Boolean = (Me.LB_Type.SelectedIndex = 1)
        ' The selection buttons require both type 1 and a selected rule.
        Dim sel As Boolean = (Not selectedRule() Is Nothing) And blue

        LB_Interface.Enabled = blue
        LB_Baud.Enabled = blue
        LB_Codepage.Enabled = blue
        LB_Databits.Enabled = blue
        LB_Handshake.Enabled = blue
        LB_Interface.Enabled = blue
        LB_Parity.Enabled = blue
        LB_Stopbits.Enabled = blue
        LB_SequenceTranslations.Enabled = blue
        TB_SequenceBefore.Enabled = blue
        TB_SequenceAfter.Enabled = blue

        TB_MarginLeft.Enabled = Not blue
        TB_MarginRight.Enabled = Not blue
        TB_MarginTop.Enabled = Not blue
        TB_MarginBottom.Enabled = Not blue

        BT_Add.Enabled = blue
        ' Add needs only type 1, while Edit, MoveUp and Remove also need a rule to act on.
        BT_Edit.Enabled = sel
        BT_MoveUp.Enabled = sel
        BT_Remove.Enabled = sel
    End Sub

#End Region

#Region "PrinterSequence events"

    ''' <summary>
    ''' Called by the sequence dialog after it changes p.Rules and also by BT_MoveUp_Click; index is
    ''' the rule to select after the refresh.
    ''' </summary>
    Private Sub frmSequ_onChangedSequence(ByVal index As Integer) Handles frmSequence.onChangedSequence
        'refresh the translation-sequences...
        fillSequencies(index)

        'update the visibility of the controls...
        UpdateVisability()

        'remove the focus from the "remove" Button
        Me.LB_SequenceTranslations.Focus()

    End Sub

#End Region

#Region "class rule - can convert and do the interpretation of one token"

    ''' <summary>
    ''' A single translation rule: which input text to look for, what to print instead, and how many
    ''' repeats of the input are required.
    ''' </summary>
    Public Class rule

        Public ReadOnly InText As String
        Public ReadOnly ToPrint As String
        Public ReadOnly OccInText As Integer
        ''' <summary>
        ''' sIn and sOut are the decoded strings that translateToken actually compares and writes;
        ''' InText and ToPrint keep the token text for display and storage.
        ''' </summary>
        Public ReadOnly sIn As String
        Public ReadOnly sOut As String

#Region "constructor"

        ''' <summary>
        ''' Parses a line such as "&gt;=2 cr = lf" into OccInText 2, InText "cr" and ToPrint "lf",
        ''' giving sIn chr 13 and sOut chr 10.
        ''' </summary>
        Public Sub New(ByVal sequence As String)
            sequence = sequence.Trim

            InText = encodeTxt(GetInText(sequence))
            ToPrint = encodeTxt(GetToPrint(sequence))
            OccInText = GetOccInText(sequence)

            ' Results are not checked here, so an invalid token simply adds nothing to sIn or
            ' sOut.
            sIn = decode(InText)
            sOut = decode(ToPrint)
        End Sub

        ''' <summary>
        ''' Builds a rule from separate parts; the text fields are trimmed and encoded, while sIn
        ''' and sOut are decoded from the parameters as passed.
        ''' </summary>
        Public Sub New(ByVal InText As String, ByVal ToPrint As String, ByVal OccInText As Integer)
            Me.OccInText = OccInText

            Me.InText = encodeTxt(InText.Trim)
            Me.ToPrint = encodeTxt(ToPrint.Trim)

            sIn = decode(InText)
            sOut = decode(ToPrint)
        End Sub

#End Region

        ''' <summary>
        ''' Produces the same "[&gt;=N ]in = out" form that the string constructor parses, which
        ''' lets UpdateTranslations and UpdateRules turn a rule into text and back.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Dim buf As String = ""
            If OccInText > 0 Then
                buf &= ">=" & OccInText.ToString & " "
            End If

            buf &= InText & " = " & ToPrint

            Return buf
        End Function

#Region "convert the sequence-part to its components"
        'extracts the InText part of the string "sequence"
        Private Function GetInText(ByVal sequence As String) As String
            Dim indx1 As Integer
            Dim indx2 As Integer

            ' Only the prefixes ">=1 " to ">=3 ", including their trailing space, are recognised;
            ' without one, the text is split at the first "=" from the start.
            If sequence.StartsWith(">=1 ") Or _
               sequence.StartsWith(">=2 ") Or _
               sequence.StartsWith(">=3 ") Then

                indx1 = 4
                ' The search starts after the prefix so that the "=" inside ">=" is not taken as
                ' the separator.
                indx2 = sequence.IndexOf("=", 4)

            Else
                indx1 = 0
                indx2 = sequence.IndexOf("=")

            End If
            If indx2 < 0 Then
                Return ""
            Else
                Return sequence.Substring(indx1, indx2 - indx1).Trim
            End If

        End Function

        'extracts the ToPrint part of the string "sequence"
        Private Function GetToPrint(ByVal sequence As String) As String
            Dim indx1 As Integer
            Dim indx2 As Integer

            If sequence.StartsWith(">=1 ") Or _
               sequence.StartsWith(">=2 ") Or _
               sequence.StartsWith(">=3 ") Then

                indx1 = 4
                indx2 = sequence.IndexOf("=", 4)

            Else
                indx1 = 0
                indx2 = sequence.IndexOf("=")

            End If
            ' A line without "=" gives an empty result, and so does a line that ends right at the
            ' "=".
            If indx2 < 0 Then
                Return ""
            ElseIf sequence.Length > indx2 + 1 Then
                Return sequence.Substring(indx2 + 1).Trim
            Else
                Return ""
            End If

        End Function

        'extracts the OccInText part of the string "sequence"
        Private Function GetOccInText(ByVal sequence As String) As Integer
            ' These match the prefixes that GetInText and GetToPrint skip; any other line counts
            ' as 0, meaning no repeat requirement.
            If sequence.StartsWith(">=1 ") Then Return 1
            If sequence.StartsWith(">=2 ") Then Return 2
            If sequence.StartsWith(">=3 ") Then Return 3
            Return 0
        End Function

#End Region

#Region "encode and decode texts"

        'shall replace the 3 character combinations of ops (e.g. "1 > 2 < 3 = 4" should be "1 gt 2 lt 3 eq 4")
        'this is done elsewhere (in RS232-printing)
        Private Function encodeTxt(ByVal txt As String) As String
            ' Padding with spaces lets " = " match a standalone "=" at either end; for example "a
            ' = b" becomes "a eq b", which decode turns back into "=".
            Dim str As String = " " & txt.Trim & " "
            str = str.Replace(" = ", " eq ")
            ' A leading standalone ">" becomes "gt", so the text written by ToString does not
            ' start with the ">=" that the parser reads as a repeat prefix.
            If str.StartsWith(" > ") Then str = " gt " & str.Substring(3)
            Return str.Trim
        End Function

#End Region

    End Class


#End Region

    ''' <summary>
    ''' One printer configuration. Its public fields are what FormReader reads from and writes to a
    ''' section, and Translations is the stored form of Rules.
    ''' </summary>
    Public Class Profile

        'generic attributes
        Public Name As String = ""
        ''' <summary>
        ''' Type 1 is the type under which UpdateVisability enables the serial and sequence
        ''' controls.
        ''' </summary>
        Public Type As Integer = 1

        'interface-attributes
        Public Intfc As Integer = 0

        'com-port-attributes
        Public Baud As Integer = 6
        Public Parity As Integer = 0
        Public Databits As Integer = 1
        Public Stopbits As Integer = 0
        Public Handshake As Integer = 0
        ''' <summary>
        ''' Must be one of the identifiers fillCodepages lists and the runtime supports, or no code
        ''' page entry gets selected.
        ''' </summary>
        Public Codepage As Integer = 437

        'documents control-sequences
        Public CtrBefore As String = ""
        ''' <summary>
        ''' Decoded as a control code by IsCode ("eof" gives 26).
        ''' </summary>
        Public CtrAfter As String = "EOF"

        'usb-attributes
        Public MarginLeft As Integer = 20
        Public MarginRight As Integer = 20
        Public MarginTop As Integer = 20
        Public MarginBottom As Integer = 20

        'translation-sequencies
        Public Translations As String = ""
        ''' <summary>
        ''' Kept in line with Translations by UpdateTranslations before writing and by UpdateRules
        ''' after reading and cloning.
        ''' </summary>
        Public Rules As New List(Of PrinterProfile.rule)

#Region "Translate-sequences"

        ''' <summary>
        ''' Looks at the start of buf_in and tries the rules in list order. The first match appends
        ''' its sOut and consumes the input; with no match one character is copied unchanged.
        ''' </summary>
        Public Sub translateToken(ByRef buf_in As StringBuilder, ByRef buf_out As StringBuilder)
            Dim str As String = buf_in.ToString
            Dim r As rule = Nothing

            Dim found As Boolean = False

            For Each r In Rules
                ' OccInText 0 or 1 matches a single occurrence, 2 needs the input twice in a row
                ' and 3 three times, e.g. rule ">=2 cr = lf" ignores a lone CR but matches CR CR.
                If str.StartsWith(r.sIn) Then
                    If r.OccInText = 0 Or r.OccInText = 1 Then
                        found = True
                    ElseIf str.StartsWith(r.sIn & r.sIn) Then
                        If r.OccInText = 2 Then
                            found = True
                        ElseIf str.StartsWith(r.sIn & r.sIn & r.sIn) Then
                            found = True
                        End If
                    End If
                End If
                ' Leaving the loop here keeps r pointing at the matched rule for the code below.
                If found Then Exit For
            Next

            If found Then
                buf_out.Append(r.sOut)
                buf_in.Remove(0, r.sIn.Length)
                ' For a repeat rule, every following repeat is also consumed, so CR CR CR x with
                ' ">=2 cr = lf" outputs one LF and leaves "x".
                If r.OccInText > 0 Then
                    While buf_in.ToString.StartsWith(r.sIn)
                        buf_in.Remove(0, r.sIn.Length)
                    End While
                End If
            ElseIf buf_in.Length > 0 Then
                ' With no matching rule the first character passes through unchanged and is
                ' removed from the input.
                buf_out.Append(buf_in(0))
                buf_in.Remove(0, 1)
            End If


        End Sub

        Public Overloads Overrides Function ToString() As String
            Return Name
        End Function

#End Region

#Region "clone the profile, updated the connected translations-sequencies"

        ''' <summary>
        ''' Copies every field. Rules pass through text: this profile's rules are written to
        ''' Translations and then parsed into new rule objects, so the copy gets its own list.
        ''' </summary>
        Public Function clone() As Profile
            Dim p As New Profile

            p.Name = Name
            p.Type = Type

            p.Intfc = Intfc

            p.Baud = Baud
            p.Parity = Parity
            p.Databits = Databits
            p.Stopbits = Stopbits
            p.Handshake = Handshake
            p.Codepage = Codepage

            p.CtrBefore = CtrBefore
            p.CtrAfter = CtrAfter

            p.MarginLeft = MarginLeft
            p.MarginRight = MarginRight
            p.MarginTop = MarginTop
            p.MarginBottom = MarginBottom

            'translate the links into the linkstring, and back...
            UpdateTranslations()
            ' UpdateTranslations above also overwrites this profile's own Translations with text
            ' built from its current rules.
            p.Translations = Translations

            'translate back...
            p.UpdateRules()

            Return p
        End Function

        ''' <summary>
        ''' One rule per line, each ended by a carriage return, in the "[&gt;=N ]in = out" form
        ''' produced by rule.ToString.
        ''' </summary>
        Private Sub UpdateTranslations()
            Translations = ""
            For Each r As rule In Rules
                Translations &= r.ToString & vbCr
            Next
        End Sub

        Private Sub UpdateRules()
            Rules.Clear()
            ' Splits on carriage returns and skips blank lines, so the trailing separator written
            ' by UpdateTranslations does not produce an empty rule.
            For Each tok As String In Translations.Trim.Split(vbCr.ToCharArray)
                If tok.Trim <> "" Then
                    Rules.Add(New rule(tok.Trim))
                End If
            Next
        End Sub

#End Region

        Public Shared Function readXML(ByVal section As String) As PrinterProfile.Profile
            Dim p As New Profile
            ' FormReader fills the fields of p from the section, replacing the field defaults.
            p.Type = -1 ' just a security, to ensure "type" is read from XML...

            FormReader.ReadUserData(p, XMLFilename, section)

            ' Nothing signals that the section is absent, which is how ReadProfiles finds the end
            ' of the numbered sections.
            If p.Type = -1 Then
                Return Nothing
            Else
                p.UpdateRules()
                Return p
            End If

        End Function

        Public Sub writeXML(ByVal section As String)
            ' Serializes Rules first so the stored Translations text matches the current rule
            ' list.
            UpdateTranslations()

            FormReader.WriteUserData(Me, XMLFilename, section)
        End Sub

    End Class

End Class
