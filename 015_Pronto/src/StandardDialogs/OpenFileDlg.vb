' Wraps a file list box in a panel offering Open, an optional renamable user button and Cancel,
' and reports how it closed through the done event, with the chosen full path. The constructor
' sets up a FormReader that localizes the controls and supplies the file list wrapper. Show and
' ShowDialog both go through DoShow, which enables refresh on file changes, resets the filter,
' refreshes the list and then applies the button layout. Each closing button raises done, then
' switches refresh off again and hides the form, so file watching runs only while the dialog is
' visible.
Option Explicit On
Option Strict On
Namespace StandardDialogs
Public Class OpenFileDlg
    'shows a panel with a fileList and different buttons.
    'calls done(button,fullpath) while closing
    'this is a container for FL_Ifc (file listbox)

    Public Enum enButton
        no
        BtOpen
        BtUser
        BtCancel
    End Enum

    Public Enum enShownButtons
        OpenCancel
        UserCancel
        OpenUserCancel
    End Enum

    Public Delegate Sub doneEventHandler(ByVal result As enButton, ByVal fullname As String)
    Public Event done As doneEventHandler

    Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Public Property Directory() As String
        Get
            ' The root "\" keeps its backslash; any other path loses its trailing one, so
            ' "C:\Data\" is returned as "C:\Data".
            Dim R As String = FL_ifc.actualpath
            If R = "\" Then 'do not remove backslash!
                'nop
            ElseIf R.EndsWith("\") Then
                R = R.Substring(0, R.Length - 1)
            End If
            Return R
        End Get
        Set(ByVal Value As String)
            ' Exactly one trailing backslash is stored, so "C:\Data" and "C:\Data\" both become
            ' "C:\Data\".
            If Value.EndsWith("\") Then
                FL_ifc.actualpath = Value
            Else
                FL_ifc.actualpath = Value & "\"
            End If
        End Set
    End Property

    Public ReadOnly Property FileFilter() As FormReader.clsFileListBox.FilterSettings
        Get
            Return FL_ifc.FileFilter
        End Get
    End Property
    Public ReadOnly Property FileList() As ListBox
        Get
            Return FL_ifc.FileList
        End Get
    End Property

    Public Sub RefreshFileList(Optional ByVal TryKeepSelection As Boolean = True)
        FL_ifc.refresh(TryKeepSelection)
    End Sub

#Region "private data"
    ''' <summary>
    ''' Until SetShownButtons is called, Open and Cancel are shown and Open is the default.
    ''' </summary>
    Private _ShownButtons As enShownButtons = enShownButtons.OpenCancel
    Private _DefaultButton As enButton = enButton.BtOpen
    Private WithEvents FormReader As FormReader
    Private FL_ifc As FormReader.clsFileListBox

    Private Sub DoShow(ByVal speakName As Boolean)
        FL_ifc.RefreshOnFilelistChange = True
        ' Filter settings made before showing are replaced by the defaults on every show.
        FL_ifc.FileFilter.UseProntoDefaultSettings()
        FL_ifc.refresh(True)
        If speakName Then
            FormReader.SpeechOut(Me.Text)
            ' The mnemonic "&" is dropped from the label, and backslashes are spoken as spaces.
            FormReader.SpeechOut(Me.L_Path.Text.Replace("&", "") & " " & FL_ifc.actualpath.Replace("\"c, " "c))
        End If
        MyBase.Show()
        Me.BringToFront()
        Me.Focus()
        Me.LB_Files.Focus()
        ' Buttons are set after the form is shown, so visibility checks in SetButtons see the
        ' current layout.
        SetButtons()
    End Sub

    Private Sub SetButtons()
        Select Case _ShownButtons
            Case enShownButtons.OpenCancel
                BT_Open.Visible = True
                BT_User.Visible = False
                BT_Cancel.Visible = True
            Case enShownButtons.OpenUserCancel
                BT_Open.Visible = True
                BT_User.Visible = True
                BT_Cancel.Visible = True
            Case enShownButtons.UserCancel
                BT_Open.Visible = False
                BT_User.Visible = True
                BT_Cancel.Visible = True
        End Select

        ' The default is cleared first, so choosing a hidden button as default leaves no default
        ' at all; for example, UserCancel with BtOpen gives none.
        FormReader.SetDefaultButton(Nothing)
        Select Case _DefaultButton
            Case enButton.no
                'nop
            Case enButton.BtOpen
                If BT_Open.Visible Then FormReader.SetDefaultButton(BT_Open)
            Case enButton.BtUser
                If BT_User.Visible Then FormReader.SetDefaultButton(BT_User)
            Case enButton.BtCancel
                If BT_Cancel.Visible Then FormReader.SetDefaultButton(BT_Cancel)
        End Select
    End Sub

    ''' <summary>
    ''' Both show paths pass False, so the title and path are never spoken from here.
    ''' </summary>
    Public Overloads Function ShowDialog() As DialogResult
        DoShow(False)
    End Function

    Public Overloads Sub Show()
        DoShow(False)
    End Sub

    Public Sub SetShownButtons(ByVal ShownButtons As enShownButtons, ByVal DefaultButton As enButton, Optional ByVal UserButtonName As String = "")
        _ShownButtons = ShownButtons
        _DefaultButton = DefaultButton
        ' The caption changes only when a name is given and the layout includes the user button.
        If UserButtonName <> "" AndAlso (ShownButtons = enShownButtons.UserCancel OrElse ShownButtons = enShownButtons.OpenUserCancel) Then
            BT_User.Text = UserButtonName
        End If
        ' While the form is hidden, the new layout waits for the next DoShow.
        If Me.Visible Then SetButtons()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml")
            .SetDefaultButton(Me.BT_Open)
            .SetCancelButton(Me.BT_Cancel)
            FL_ifc = .InitFileListBox(Me.LB_Files)
            FL_ifc.AllowMarking = False
            FL_ifc.RefreshOnFilelistChange = False 'must be switchedt on only while beeing viible (otherwise file changes could fire event - then focus could jump to this invisible window (because it is focused))
        End With
    End Sub

    Private Sub BtOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Open.Click
        DoButtonOpen(enButton.BtOpen)
    End Sub

    Private Sub BtUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_User.Click
        DoButtonOpen(enButton.BtUser)
    End Sub

    ''' <summary>
    ''' With no selection, or a file in folder-only mode, or a folder otherwise, it returns and the
    ''' dialog stays open; otherwise done is raised before the form hides.
    ''' </summary>
    Private Sub DoButtonOpen(ByVal button As enButton)
        Dim N As FormReader.clsFileListBox.clsFileProps = SelectedFileOrFolder()
        If N Is Nothing Then Return
        If FileFilter.ShowFoldersOnly Then
            If Not N.isFolder Then Return
            RaiseEvent done(button, N.di.FullName)
        Else
            If N.isFolder Then Return
            RaiseEvent done(button, N.fi.FullName)
        End If
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()
    End Sub

    Private Function SelectedFileOrFolder() As FormReader.clsFileListBox.clsFileProps
        If LB_Files.SelectedItem Is Nothing Then
            Return Nothing
        End If
        Return DirectCast(LB_Files.SelectedItem, FormReader.clsFileListBox.clsFileProps)
    End Function

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Cancel always reports an empty path.
        RaiseEvent done(enButton.BtCancel, "")
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()
    End Sub

    Private Sub TbPath_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Path.GotFocus
        Dim S As String = FL_ifc.actualpath
        ' The text box shows the path without its leading backslash, so "\Docs\" appears as
        ' "Docs\"; the text is fully selected so typing replaces it.
        If S.Length > 0 AndAlso S(0) = "\" Then
            S = S.Substring(1)
        End If
        TB_Path.Text = S
        TB_Path.SelectAll()
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        ' Only speech for the path box is changed, so its backslashes are read as spaces, just as
        ' DoShow speaks the path.
        If C Is Nothing OrElse C.C IsNot TB_Path Then Return
        'replace backslash by blank
        content = content.Replace("\", " ")
    End Sub
#End Region 'private data

End Class
End Namespace
