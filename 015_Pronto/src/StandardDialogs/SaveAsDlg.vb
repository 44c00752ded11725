' Runs a non-modal save-as dialog that collects a folder and a file name, builds a cleaned full
' path from them, may confirm an overwrite, and reports the outcome through the done event.
' SetShownButtons stores which buttons to show and which is the default, and SetButtons applies
' that state each time the dialog is shown. The Browse button opens a folder picker, whose done
' event writes the chosen folder back into the path box. Save and user clicks both go through
' DoButtonSave. When an overwrite prompt is needed, the path and the button are held in fields
' until the message box callback answers.
Imports Pronto.Settings
Namespace StandardDialogs
Public Class SaveAsDlg

    ''' <summary>
    ''' When set and the built path names a file that already exists, the matching button asks
    ''' before raising done.
    ''' </summary>
    Public OverwritePrompt_SaveButton As Boolean = False
    Public OverwritePrompt_UserButton As Boolean = False
    ''' <summary>
    ''' Given without a dot and appended only when the built name has no extension, so "report" with
    ''' "txt" becomes "report.txt".
    ''' </summary>
    Public DefaultExt As String = ""
    Public Enum enShownButtons
        SaveCancel
        UserCancel
        SaveUserCancel
    End Enum
    Public Enum enButton
        no
        BtSave
        BtUser
        BtCancel
    End Enum
    ''' <summary>
    ''' Raised once for each close: Cancel passes an empty name, and the save buttons pass the
    ''' cleaned full path.
    ''' </summary>
    Public Event done(ByVal result As enButton, ByVal fullname As String)
    Private WithEvents FormReader As FormReader
    Private WithEvents frmSelectFolder As SelectFolderDlg
    Private str As SaveAsDlg_Strings

#Region "public interface"
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        MyNew()

    End Sub


    Public Property Directory() As String
        Get
            Directory = TB_Path.Text
        End Get
        Set(ByVal Value As String)
            Me.TB_Path.Text = Value
        End Set
    End Property

    ReadOnly Property FileFilter() As FormReader.clsFileListBox.FilterSettings
        Get
            FileFilter = frmSelectFolder.FileFilter
        End Get

    End Property

    ''' <summary>
    ''' This and the next field are kept so SetButtons can apply them again on every show.
    ''' </summary>
    Private _ShownButtons As enShownButtons = enShownButtons.SaveCancel
    Private _DefaultButton As enButton = enButton.BtSave
    Public Sub SetShownButtons(ByVal ShownButtons As enShownButtons, ByVal DefaultButton As enButton, Optional ByVal UserButtonName As String = "")
        'adjusts which Buttons are shown at bottom (default)
        'change the names of the buttons to more contextual meaningful ones:
        _ShownButtons = ShownButtons
        _DefaultButton = DefaultButton
        ' The label is changed only when the chosen layout shows the user button.
        If Not (UserButtonName = "") Then
            If ShownButtons = enShownButtons.UserCancel OrElse ShownButtons = enShownButtons.SaveUserCancel Then
                Me.BT_User.Text = UserButtonName
            End If
        End If
        ' While the dialog is hidden, the change waits until DoShow calls SetButtons.
        If Me.Visible Then SetButtons()
    End Sub

    Private Sub SetButtons()
        Select Case _ShownButtons
            Case enShownButtons.SaveCancel
                Me.BT_Save.Visible = True
                Me.BT_User.Visible = False
                Me.BT_Cancel.Visible = True
            Case enShownButtons.SaveUserCancel
                Me.BT_Save.Visible = True
                Me.BT_User.Visible = True
                Me.BT_Cancel.Visible = True
            Case enShownButtons.UserCancel
                Me.BT_Save.Visible = False
                Me.BT_User.Visible = True
                Me.BT_Cancel.Visible = True
        End Select
        ' The default is cleared first so a hidden button is never left as the default, and
        ' enButton.no leaves no default at all.
        Me.FormReader.SetDefaultButton(Nothing)
        Select Case _DefaultButton
            Case enButton.no
            Case enButton.BtSave
                If Me.BT_Save.Visible Then Me.FormReader.SetDefaultButton(Me.BT_Save)
            Case enButton.BtUser
                If Me.BT_User.Visible Then Me.FormReader.SetDefaultButton(Me.BT_User)
            Case enButton.BtCancel
                If Me.BT_Cancel.Visible Then Me.FormReader.SetDefaultButton(Me.BT_Cancel)
        End Select
    End Sub
    Public Overloads Sub Show(ByVal DefaultName As String)
        DoShow(DefaultName)
    End Sub
    Public Overloads Sub Show()
        DoShow("")
    End Sub

#End Region
#Region "private implementation"


    Private Sub MyNew()
        'Constructor
        str = New SaveAsDlg_Strings
        Me.FormReader = New FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            ' SetButtons replaces this default each time the dialog is shown.
            .SetDefaultButton(Me.BT_Save)
            .SetCancelButton(Me.BT_Cancel)
            .LocalizeStrings(Me.str, "MainMenu.xml", "")
        End With
        ' Created once and reused for each Browse, and its result comes back through
        ' frmSelectFolder_done.
        Me.frmSelectFolder = New SelectFolderDlg
    End Sub
    Private Sub DoShow(ByVal DefaultName As String)
        Me.TB_Name.Text = DefaultName
        MyBase.Show()
        Me.Focus()
        Me.TB_Name.Focus()
        ' Must run after MyBase.Show, because a child's Visible reads False while its form is
        ' hidden, and then no default button would be set.
        SetButtons()

    End Sub

    Private Sub BT_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Browse.Click
        Me.TB_Path.Focus()

        Me.frmSelectFolder.Show(Me.TB_Path.Text)
    End Sub

    Private Sub BtSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Save.Click
        DoButtonSave(enButton.BtSave)
    End Sub

    Private Sub BtUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_User.Click
        DoButtonSave(enButton.BtUser)
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(enButton.BtCancel, "")
        'clean up and close
        Me.Hide()
    End Sub
    Private Sub DoButtonSave(ByVal button As enButton)
        ' Invalid file-name characters become underscores, so " a/b " becomes "\a_b". The leading
        ' backslash joins the name to the folder.
        Dim fname As String = "\" & String.Join("_", Me.TB_Name.Text.Trim.Split(System.IO.Path.GetInvalidFileNameChars))
        ' append name typed into name textbox to path in path textbox
        If Not (Me.Directory = "\") Then
            'still subdirectory in path textbox:
            fname = Me.Directory & fname
        End If
        ' Each pass replaces every occurrence of the first invalid path character it finds, and
        ' the loop ends when none is left.
        While True
            Dim i As Int32 = fname.IndexOfAny(System.IO.Path.GetInvalidPathChars)
            If i < 0 Then Exit While
            fname = fname.Replace(fname(i), "_")
        End While
        If System.IO.Path.GetExtension(fname) = "" Then
            If DefaultExt <> "" Then
                fname = fname & "." & DefaultExt
            End If
        End If
        Dim DoOverwritePrompt As Boolean = False
        If (button = enButton.BtSave And OverwritePrompt_SaveButton) OrElse _
                    (button = enButton.BtUser And OverwritePrompt_UserButton) Then
            DoOverwritePrompt = True
        End If
        If (DoOverwritePrompt) And (System.IO.File.Exists(fname)) Then
            ' The message box answers later through a callback, so the pending path and button are
            ' kept here and the dialog stays open.
            MsgBox_fullname = fname
            MsgBox_button = button
            MsgBox.Show(str.MsgOverwrite, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf MsgBox_Done)
        Else
            'no file with the same name and path found: Hide window & make file
            RaiseEvent done(button, fname)
            'clean up and close
            Me.Hide()
        End If
    End Sub
    Dim MsgBox_fullname As String
    Dim MsgBox_button As enButton
    Private Sub MsgBox_Done(ByVal DlgResult As System.Windows.Forms.DialogResult)
        Select Case DlgResult
            Case Windows.Forms.DialogResult.Yes
                'go ahead b/c responses for overwrite is yes
                RaiseEvent done(MsgBox_button, MsgBox_fullname)
                'clean up and close
                Me.Hide()
            ' Any answer other than Yes keeps the dialog open, so the user can pick another name.
            Case Else
                'do nothing and stay in function
        End Select
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If Not (C Is Nothing) AndAlso C.C Is TB_Path Then
            ' For the path box only, backslashes are spoken as spaces, so the folder names are
            ' read as separate words.
            content = content.Replace("\", " ")
        End If
    End Sub

    Private Sub frmSelectFolder_done(ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String) Handles frmSelectFolder.done
        ' A cancelled folder choice leaves the current path unchanged.
        If result = Windows.Forms.DialogResult.OK Then
            Me.TB_Path.Text = fullname
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Holds the default English text, which LocalizeStrings may replace during construction.
    ''' </summary>
    Private Class SaveAsDlg_Strings
        Public MsgOverwrite As String = "File already exists. Overwrite?"
    End Class
End Class
End Namespace
