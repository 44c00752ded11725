Imports System.Text

Namespace StandardDialogs
''' <summary>
''' The print dialog: print range, number of copies and printer profile. OK collects the pages into a
''' print task and shows them in PrintPreview, whose Print button sends the task to the printer port.
''' Controls and layout come from InitializeComponent in the designer partial.
''' </summary>
Public Class PrintText
    ''' <summary>
    ''' Supplies the text to print: page -1 is the marked block; the text comes in blocks of
    ''' blocksize characters, or through the clipboard (see Editor.Print_GetText).
    ''' </summary>
    Public Delegate Function fnGetText(ByVal page As Integer, ByVal block As Integer, ByVal blocksize As Integer, ByRef UseClipboard As Boolean, ByRef position As Integer) As String

    Private Shared dlg As PrintText
    Friend Shared str As New PrintText_Strings

    Private WithEvents FormReader As FormReader
    Private WithEvents frmProfile As PrinterProfile
    Private WithEvents frmPreview As PrintPreview

    Private GetText As fnGetText
    Private PageCount As Integer
    Private CurrentPage As Integer
    ''' <summary>The pages of each LB_Range entry; -1 is the marked block.</summary>
    Private Ranges As New List(Of List(Of Integer))
    Friend Task As clsPrintTask

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .LocalizeStrings(str, "Editor.xml", "")
            .SetDefaultButton(BtOK)
            .SetCancelButton(Btcancel)
        End With
        frmProfile = New PrinterProfile("Editor.xml")
        frmPreview = New PrintPreview("Editor.xml")
    End Sub

    ''' <summary>
    ''' Opens the print dialog for a text of pagecount pages with the cursor on page.
    ''' </summary>
    Public Overloads Shared Sub Show(ByVal marked As Boolean, ByVal pagecount As Integer, ByVal page As Integer, ByVal GetText As fnGetText)
        If dlg Is Nothing Then dlg = New PrintText
        dlg.DoShow(marked, pagecount, page, GetText)
    End Sub

    Private Sub DoShow(ByVal marked As Boolean, ByVal pagecount As Integer, ByVal page As Integer, ByVal GetText As fnGetText)
        Me.GetText = GetText
        Me.PageCount = Math.Max(pagecount, 1)
        Me.CurrentPage = Math.Max(page, 1)
        LB_Range.Items.Clear()
        Ranges.Clear()
        Dim all As New List(Of Integer)
        For i As Integer = 1 To Me.PageCount
            all.Add(i)
        Next
        AddRange(str.Range_All.Replace("_PAGES_", Me.PageCount.ToString), all)
        AddRange(str.Range_CurrentPage.Replace("_PAGE_", Me.CurrentPage.ToString), New List(Of Integer)(New Integer() {Me.CurrentPage}))
        If marked Then AddRange(str.Range_Marked, New List(Of Integer)(New Integer() {-1}))
        LB_Range.SelectedIndex = If(marked, 2, 0)
        TB_Number.Text = "1"
        PrinterProfile.ReadProfiles()
        FillProfiles(Nothing)
        FormReader.SetInitialFocus(LB_Range)
        MyBase.Show()
    End Sub

    Private Sub AddRange(ByVal text As String, ByVal pages As List(Of Integer))
        LB_Range.Items.Add(text)
        Ranges.Add(pages)
    End Sub

    Private Sub FillProfiles(ByVal selected As PrinterProfile.Profile)
        LB_Profile.Items.Clear()
        For Each p As PrinterProfile.Profile In PrinterProfile.Profiles
            LB_Profile.Items.Add(p)
        Next
        If selected IsNot Nothing AndAlso LB_Profile.Items.Contains(selected) Then
            LB_Profile.SelectedItem = selected
        ElseIf LB_Profile.Items.Count > 0 Then
            LB_Profile.SelectedIndex = 0
        End If
        BT_Change.Enabled = LB_Profile.Items.Count > 0
        BT_Remove.Enabled = LB_Profile.Items.Count > 0
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim copies As Integer
        If Not Integer.TryParse(TB_Number.Text.Trim, copies) OrElse copies < 1 Then
            TB_Number.Focus()
            MsgBox.ShowMessage(str.Msg_InvalidCopies, MsgBox.enMessageType.error)
            Return
        End If
        Dim profile As PrinterProfile.Profile = TryCast(LB_Profile.SelectedItem, PrinterProfile.Profile)
        If profile Is Nothing Then
            LB_Profile.Focus()
            MsgBox.ShowMessage(str.Msg_NoProfile, MsgBox.enMessageType.error)
            Return
        End If
        Task = New clsPrintTask(profile, copies)
        For Each page As Integer In Ranges(Math.Max(LB_Range.SelectedIndex, 0))
            Task.AddPage(page, GetText)
        Next
        Me.Hide()
        frmPreview.Show(Task)
    End Sub

    Private Sub Btcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub

    Private Sub frmPreview_On_BT_Print() Handles frmPreview.On_BT_Print
        If Task.Print() Then
            MsgBox.ShowMessage(str.Msg_Printed, MsgBox.enMessageType.hint_speechonly)
        Else
            MsgBox.ShowMessage(str.Msg_PrinterNotAvailable, MsgBox.enMessageType.error)
        End If
    End Sub

    Private Sub BT_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Add.Click
        frmProfile.Show(CType(Nothing, PrinterProfile.Profile))
    End Sub

    Private Sub BT_Change_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Change.Click
        Dim p As PrinterProfile.Profile = TryCast(LB_Profile.SelectedItem, PrinterProfile.Profile)
        If p IsNot Nothing Then frmProfile.Show(p)
    End Sub

    Private Sub BT_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Remove.Click
        Dim p As PrinterProfile.Profile = TryCast(LB_Profile.SelectedItem, PrinterProfile.Profile)
        If p Is Nothing Then Return
        PrinterProfile.Profiles.Remove(p)
        PrinterProfile.SaveProfiles()
        FillProfiles(Nothing)
    End Sub

    Private Sub frmProfile_onChangedProfile(ByVal p As PrinterProfile.Profile) Handles frmProfile.onChangedProfile
        FillProfiles(p)
    End Sub

    ''' <summary>
    ''' One print job: the pages' text, how many copies, and the profile that says how the text is
    ''' sent. PreviewData describes each page for PrintPreview.
    ''' </summary>
    Public Class clsPrintTask
        Public copies As Integer
        Public PreviewData As New List(Of PagePreviewData)
        ''' <summary>True when the profile's PCL margins left no room and were put back to the defaults.</summary>
        Public invalidMargin As Boolean
        Friend ReadOnly Profile As PrinterProfile.Profile
        Private Pages As New List(Of String)

        Private Const BlockSize As Integer = 10000
        ''' <summary>PCL page in columns and lines (10 characters per inch, 6 lines per inch, letter).</summary>
        Private Const PclColumns As Integer = 85
        Private Const PclLines As Integer = 66

        Friend Sub New(ByVal profile As PrinterProfile.Profile, ByVal copies As Integer)
            Me.Profile = profile.clone
            Me.copies = copies
            Dim defaults As New PrinterProfile.Profile
            If Me.Profile.MarginLeft + Me.Profile.MarginRight >= PclColumns Then
                Me.Profile.MarginLeft = defaults.MarginLeft : Me.Profile.MarginRight = defaults.MarginRight
                invalidMargin = True
            End If
            If Me.Profile.MarginTop + Me.Profile.MarginBottom >= PclLines Then
                Me.Profile.MarginTop = defaults.MarginTop : Me.Profile.MarginBottom = defaults.MarginBottom
                invalidMargin = True
            End If
        End Sub

        ''' <summary>Reads one page (-1: the marked block) block by block.</summary>
        Friend Sub AddPage(ByVal page As Integer, ByVal GetText As fnGetText)
            Dim text As New StringBuilder
            Dim start As Integer = -1
            Dim block As Integer = 0
            Do
                Dim UseClipboard As Boolean = False
                Dim position As Integer
                Dim piece As String = GetText(page, block, BlockSize, UseClipboard, position)
                If piece = "" Then Exit Do
                If start < 0 Then start = position
                text.Append(piece)
                block += 1
            Loop
            If start < 0 Then Return
            Dim s As String = text.ToString
            Pages.Add(s)
            Dim words As String = s.Replace(vbCr, " ").Replace(ChrW(12), " ").Trim
            Dim pd As New PagePreviewData
            pd.StartPos = start
            pd.EndPos = start + s.Length
            pd.startsWith = If(words.Length > 20, words.Substring(0, 20), words)
            pd.endsWith = If(words.Length > 20, words.Substring(words.Length - 20), words)
            PreviewData.Add(pd)
        End Sub

        ''' <summary>
        ''' The bytes for the printer. Braille (embosser) profiles send the control codes before, each
        ''' page through the translation rules in the profile's code page, and the codes after; PCL
        ''' profiles send a reset, the margins and the pages.
        ''' </summary>
        Friend Function Render() As Byte()
            Dim body As New StringBuilder
            For c As Integer = 1 To copies
                For i As Integer = 0 To Pages.Count - 1
                    Dim page As String = Pages(i).Replace(vbCr, vbCrLf)
                    If Not page.EndsWith(ChrW(12)) Then page &= ChrW(12)
                    body.Append(page)
                Next
            Next
            Dim enc As Encoding
            Dim out As New StringBuilder
            If Profile.Type = 1 Then
                Try
                    enc = Encoding.GetEncoding(Profile.Codepage)
                Catch ex As Exception
                    enc = Encoding.ASCII
                End Try
                If Profile.CtrBefore.Trim <> "" Then out.Append(PrinterProfile.decode(Profile.CtrBefore))
                Do While body.Length > 0
                    Profile.translateToken(body, out)
                Loop
                If Profile.CtrAfter.Trim <> "" Then out.Append(PrinterProfile.decode(Profile.CtrAfter))
            Else
                enc = Encoding.GetEncoding(28591)
                Const ESC As Char = ChrW(27)
                out.Append(ESC & "E")
                out.Append(ESC & "&a" & Profile.MarginLeft & "L" & ESC & "&a" & (PclColumns - Profile.MarginRight) & "M")
                out.Append(ESC & "&l" & Profile.MarginTop & "E" & ESC & "&l" & (PclLines - Profile.MarginTop - Profile.MarginBottom) & "F")
                out.Append(body.ToString)
                out.Append(ESC & "E")
            End If
            Return enc.GetBytes(out.ToString)
        End Function

        ''' <summary>Sends the task through the profile's interface; False when the port refuses it.</summary>
        Friend Function Print() As Boolean
            Return PrinterPort.Send(Profile, Render())
        End Function
    End Class

    ''' <summary>One page of a print task as PrintPreview lists it.</summary>
    Public Class PagePreviewData
        Public StartPos As Integer
        Public EndPos As Integer
        Public startsWith As String = ""
        Public endsWith As String = ""
    End Class

    ''' <summary>English defaults; LocalizeStrings replaces them from Editor.xml.</summary>
    Friend Class PrintText_Strings
        Public Range_All As String = "All pages, _PAGES_"
        Public Range_CurrentPage As String = "Current page, _PAGE_"
        Public Range_Marked As String = "Marked text"
        Public Msg_InvalidCopies As String = "The number of copies must be 1 or more."
        Public Msg_NoProfile As String = "Please add a printer profile first."
        Public Msg_Printed As String = "Printed."
        Public Msg_PrinterNotAvailable As String = "The printer is not available."
        Public Msg_InvalidToken As String = "Invalid control code _TOKEN_."
        Public Msg_InvalidMargin As String = "Margins are numbers from 0 to 100."
        Public Msg_Preview_Overview As String = "_COPIES_ copies of _PAGES_ pages, _TOTALPAGES_ pages in all"
        Public Msg_Preview_PageData As String = "Page _PAGE_, _STARTPOS_ to _ENDPOS_: _STARTTEXT_ ... _ENDTEXT_"
        Public Msg_MarginsHaveBeenCorrected As String = "the margins have been corrected"
    End Class
End Class
End Namespace
