' Collects the destination path and optional password for zipping a file or folder, and reports
' them to its owner through the done event. Show proposes a zip file beside the source. Browse
' opens a reusable save-as dialog whose done event writes the chosen path back into the text box.
' OK and Cancel each raise done and hide the form rather than closing it.
Imports System.IO
Imports Pronto.Strings
Imports Pronto.FormReader.clsFileListBox

Partial Public Class ZipDlg
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader

    Private fpSource As clsFileProps 'can be a folder

    Dim WithEvents frmSaveAs As Pronto.StandardDialogs.SaveAsDlg

    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String, ByVal Password As String)

    ''' <summary>
    ''' Localizes the controls and maps Enter and Escape to OK and Cancel; the save-as dialog is
    ''' built once here and reused on every browse.
    ''' </summary>
    Private Sub MyNew()

        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With

        'create save as dialog

        frmSaveAs = New Pronto.StandardDialogs.SaveAsDlg

    End Sub

    Overloads Sub Show(ByVal FileOrFolder As clsFileProps)

        fpSource = FileOrFolder

        Dim SourceName As String
        If fpSource.isFolder Then
            SourceName = fpSource.di.FullName
        Else
            SourceName = fpSource.fi.FullName
        End If

        ' Appends a separator so the file name can be joined directly, except when the directory
        ' is already "\".
        Dim Destdir As String = System.IO.Path.GetDirectoryName(SourceName)
        If Destdir <> "\" Then Destdir = Destdir & System.IO.Path.DirectorySeparatorChar

        Dim DestFile As String = System.IO.Path.GetFileName(SourceName)
        ' A file such as C:\data\report.txt gives report.zip, and a folder C:\data\photos gives
        ' photos.zip, both placed in C:\data\.
        DestFile = System.IO.Path.ChangeExtension(DestFile, ".zip")

        MyBase.Show()

        TB_File.Text = Destdir & DestFile
        TB_Password.Text = ""
        TB_Password.PasswordChar = Pronto.Strings.General.PasswordCharacter(0)

        TB_File.Focus()

    End Sub

    Private Sub BtBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Browse.Click

        'determine and create default directory

        Dim dir As String = Path.GetDirectoryName(TB_File.Text)
        If dir Is Nothing Then
            dir = ""
        End If
        Dim di As System.IO.DirectoryInfo
        ' Climbs toward the root by cutting the last path segment until an existing directory is
        ' found. For example, a missing C:\a\b becomes C:\a. It falls back to "\" when nothing is
        ' left.
        Do
            If dir = "" Then
                dir = "\"
                Exit Do
            End If
            di = New System.IO.DirectoryInfo(dir)
            If di.Exists Then Exit Do
            Dim i As Integer = dir.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            If i >= 0 Then
                dir = dir.Substring(0, i)
            Else
                dir = "\"
                Exit Do
            End If
        Loop

        'show save as dialog

        frmSaveAs.DefaultExt = "zip"
        frmSaveAs.Directory = dir
        frmSaveAs.Show(Path.GetFileNameWithoutExtension(TB_File.Text))

    End Sub

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        RaiseEvent done(DialogResult.OK, TB_File.Text, TB_Password.Text)
        Hide()

    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click

        ' Cancel reports empty strings for both the path and the password.
        RaiseEvent done(DialogResult.Cancel, "", "")
        Hide()

    End Sub

    ''' <summary>
    ''' Only the save button replaces the path, then moves focus on to the password.
    ''' </summary>
    Private Sub frmSaveAs_done(ByVal result As Pronto.StandardDialogs.SaveAsDlg.enButton, ByVal fullname As String) Handles frmSaveAs.done

        If result = Pronto.StandardDialogs.SaveAsDlg.enButton.BtSave Then
            TB_File.Text = fullname
            TB_Password.Focus()
        Else
            TB_File.Focus()
        End If

    End Sub

End Class
