''' <summary>
''' Asks where a zip file should be extracted. Show records the zip path and fills the folder box
''' with the zip's own directory. Browse opens a folder dialog that starts at the nearest existing
''' folder, and a confirmed choice from that dialog is copied back into the box. OK and Cancel both
''' raise done with the stored zip path and a DialogResult, passing the typed folder on OK and an
''' empty string on Cancel, then hide the form.
''' </summary>
Public Class Unzip

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen
        MyNew()
    End Sub

#Region " Components "
    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Set by Show and returned unchanged in every done event.
    ''' </summary>
    Private ZipFile As String
    Private WithEvents frmSelectFolder As Pronto.StandardDialogs.SelectFolderDlg
#End Region

#Region " Event Definitions "
    Delegate Sub doneEventHandler(ByVal Zipfile As String, _
                                        ByVal result As DialogResult, _
                                        ByVal fullname As String)
    Event done As doneEventHandler
#End Region

#Region " Methods "
    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
        frmSelectFolder = New Pronto.StandardDialogs.SelectFolderDlg
    End Sub

    Shadows Sub Show(ByVal ZipFileFullname As String)
        ZipFile = ZipFileFullname
        MyBase.Show()
        TB_Folder.Text = System.IO.Path.GetDirectoryName(ZipFileFullname)
        TB_Folder.Focus()
    End Sub

    ''' <summary>
    ''' Walks up the typed path until a folder exists. For example, with "C:\a\missing\x" where only
    ''' C:\a exists, "\x" is cut, then "\missing", ending at "C:\a". An empty path or one with no
    ''' separator falls back to "\".
    ''' </summary>
    Private Sub BtBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Browse.Click
        Dim diFolder As System.IO.DirectoryInfo
        Dim sFolder As String = TB_Folder.Text
        Do
            If sFolder = "" Then
                sFolder = "\"
                Exit Do
            End If
            diFolder = New System.IO.DirectoryInfo(sFolder)
            If diFolder.Exists Then Exit Do
            Dim pos As Integer = sFolder.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            If pos >= 0 Then
                sFolder = sFolder.Substring(0, pos)
            Else
                sFolder = "\"
                Exit Do
            End If
        Loop
        ' The chosen folder arrives later through frmSelectFolder_done.
        frmSelectFolder.Show(sFolder)
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' The folder text is sent as typed and is not checked for existence here.
        RaiseEvent done(ZipFile, Windows.Forms.DialogResult.OK, TB_Folder.Text)
        Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(ZipFile, Windows.Forms.DialogResult.Cancel, "")
        Hide()
    End Sub

    ''' <summary>
    ''' Only OK replaces the text; any other result keeps what was there.
    ''' </summary>
    Private Sub frmSelectFolder_done(ByVal result As System.Windows.Forms.DialogResult, _
                                     ByVal fullname As String) Handles frmSelectFolder.done
        If result = Windows.Forms.DialogResult.OK Then
            TB_Folder.Text = fullname
        End If
        TB_Folder.Focus()
    End Sub
#End Region

End Class
