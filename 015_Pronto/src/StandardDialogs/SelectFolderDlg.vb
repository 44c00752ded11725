' A folder picker that wraps a FormReader file-list box limited to folders and reports the choice
' through the done event. MyNew sets up the list once at construction, with auto-refresh off.
' Show(folder) turns auto-refresh on, sets the path and rebuilds the list. OK and Cancel raise
' done, turn auto-refresh off again and hide the form.
Option Explicit On 
Option Strict On

Namespace StandardDialogs
Public Class SelectFolderDlg

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        MyNew()
    End Sub

#End Region

    ''' <summary>
    ''' The getter drops one trailing backslash except at the root, so "C:\Data\" reads as "C:\Data"
    ''' and "\" stays "\"; the setter adds one, so Nothing becomes "\" and "C:\Data" becomes
    ''' "C:\Data\".
    ''' </summary>
    Public Property Directory() As String
        Get
            Dim result As String
            result = FL_ifc.actualpath
            If result = "\" Then
                'ok
            ElseIf result.EndsWith("\") Then
                result = result.Substring(0, result.Length - 1)
            End If
            Return result
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Value = "\"
            If Value.EndsWith("\") Then
                FL_ifc.actualpath = Value
            Else
                FL_ifc.actualpath = Value & "\"
            End If
        End Set
    End Property

    Public ReadOnly Property FileFilter() As FormReader.clsFileListBox.FilterSettings
        Get
            Return (FL_ifc.FileFilter)
        End Get
    End Property

    Public Sub RefreshFileList(Optional ByVal TryKeepSelection As Boolean = True)
        FL_ifc.refresh(TryKeepSelection, False)
    End Sub

    Public Event done(ByVal result As DialogResult, ByVal fullname As String)
    Public Overloads Sub Show(ByVal SelectedFolder As String)
        FL_ifc.RefreshOnFilelistChange = True
        FL_ifc.FileFilter.UseProntoDefaultSettings()

        ' Filter and path are set before the refresh so the list is built for the new folder;
        ' False drops the old selection.
        Directory = SelectedFolder
        FL_ifc.refresh(False, False)

        Me.Show()
        LB_Folders.Focus()
    End Sub

    Private WithEvents FormReader As FormReader
    Private WithEvents FL_ifc As FormReader.clsFileListBox

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
            FL_ifc = .InitFileListBox(LB_Folders)
            FL_ifc.AllowMarking = False
            FL_ifc.RefreshOnFilelistChange = False
            FL_ifc.FileFilter.ShowFoldersOnly = True
        End With
    End Sub

    Private frmNewDir As NewDirectory
    Private Sub BtCreateNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_NewFolder.Click
        ' The NewDirectory form is created once and reused.
        If frmNewDir Is Nothing Then frmNewDir = New NewDirectory
        frmNewDir.Show(Directory, False, AddressOf NewDir_Done, False)
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Raised before hiding, so handlers still see the current Directory.
        RaiseEvent done(DialogResult.OK, Directory)
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(DialogResult.Cancel, "")
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()
    End Sub


    Private Sub NewDir_Done(ByVal result As DialogResult, ByVal NewDirFullname As String)
        If result = Windows.Forms.DialogResult.OK Then
            ' Speaks the label without its "&" accelerator and the path with backslashes read as
            ' spaces, then reopens the list at the new folder.
            FormReader.SpeechOut(L_Path.Text.Replace("&", "") & " " & NewDirFullname.Replace("\"c, " "c), True, Nothing, False)
            Show(NewDirFullname)
        End If
    End Sub

    Private Sub FL_ifc_ContentChanged() Handles FL_ifc.ContentChanged
        ' Keeps the path box in step with the list's current folder.
        TB_Path.Text = Directory
    End Sub

End Class
End Namespace
