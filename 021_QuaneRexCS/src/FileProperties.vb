' A dialog that shows a file list entry's path, name, size, date and Hidden/ReadOnly/System flags,
' and lets the user rename the entry or change those flags. The caller passes the entry and its
' list box to init, and the controls are filled on the next activation rather than inside init. OK
' runs change_fileprops, and its result code decides between hiding the form and raising done, or
' reloading the controls and showing an error. Zip entries are never changed on disk. Virtual
' entries are renamed through the list box's FTP_rename and skip attribute changes.
Option Explicit On 
Option Strict On

Imports Pronto
Imports System.IO
Imports Audio = Pronto.Audio

Partial Public Class FileProperties
    Inherits System.Windows.Forms.Form
    '==========================================
    Private WithEvents FormReader As Pronto.FormReader
    Private fp As Pronto.FormReader.clsFileListBox.clsFileProps
    Private flb As Pronto.FormReader.clsFileListBox
    ''' <summary>
    ''' Set by init. IsProtected_Name makes the name box read-only, and change_fileprops skips
    ''' renaming while it is set.
    ''' </summary>
    Private IsProtected_Name As Boolean = False
    ''' <summary>
    ''' Set by init. It disables toggling of the Hidden and System boxes.
    ''' </summary>
    Private IsProtected_Attr As Boolean = False
    ''' <summary>
    ''' Set by init and cleared by the first Activated after it, so the controls load once per init
    ''' call.
    ''' </summary>
    Private fillPending As Boolean = False
    Public Event done()
    '========================================================
    Sub New()
        MyBase.New()

        '-- add any initialization after the InitializeComponent() call

        InitializeComponent() 'designer 
        ' Must run after InitializeComponent, because it uses BT_OK and BT_Cancel, which the
        ' designer creates.
        MyNew()
    End Sub
    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, True)
  
        With FormReader
            If Config.UI_Style = Config.enUI_Style.screenreader Then
                .LocalizeControls("FileManager.xml", Nothing)
            End If
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
    '========================================================
    Public Sub init(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps, ByVal flb As Pronto.FormReader.clsFileListBox, _
                    ByVal renameOnly As Boolean, ByVal speakName As Boolean, ByVal IsWriteProtected As Boolean)

        Me.fp = fp
        Me.flb = flb
        fillPending = True
        Dim formname As String = Nothing
      
        If renameOnly Then
            L_Path.Visible = False
            TB_Path.Visible = False
            L_Size.Visible = False
            TB_Size.Visible = False
            L_Date.Visible = False
            TB_Date.Visible = False
            CB_Readonly.Visible = False
            CB_Hidden.Visible = False
            CB_System.Visible = False
            formname = "FileRename"
        Else
            L_Path.Visible = True
            TB_Path.Visible = True
            L_Size.Visible = True
            TB_Size.Visible = True
            L_Date.Visible = True
            TB_Date.Visible = True
            CB_Readonly.Visible = True
            CB_Hidden.Visible = True
            CB_System.Visible = True
            formname = "FileProperties"
        End If

        ' Runs after the renameOnly branch, so virtual items hide the attribute boxes even in full
        ' properties mode.
        If fp.isVirtualItem Then
            CB_Readonly.Visible = False
            CB_Hidden.Visible = False
            CB_System.Visible = False
        End If

        ' Zip items lock both name and attributes, while virtual items lock only attributes.
        IsProtected_Name = IsWriteProtected Or fp.isZipItem
        IsProtected_Attr = IsWriteProtected Or fp.isZipItem Or fp.isVirtualItem

        TB_Name.ReadOnly = IsProtected_Name
        CB_Hidden.AutoCheck = Not IsProtected_Attr
        CB_Readonly.AutoCheck = True '-- key wird übel beschnitten -> dann ist qtritt nicht mehr möglich
        CB_System.AutoCheck = Not IsProtected_Attr

        If Config.UI_Style = Config.enUI_Style.conversational Then
            Me.FormReader.LocalizeControls("FileManager.xml", formname)
        Else
            If speakName Then
                Dim str As String = Me.Text

                ' The form title may hold two titles joined by "_OR_". Rename mode speaks the part
                ' after it and properties mode the part before it, so "Properties _OR_ Rename"
                ' speaks "Rename" in rename mode. An empty char array makes the trims remove
                ' whitespace.
                Dim i As Integer = str.IndexOf("_OR_")
                If i >= 0 Then
                    If renameOnly Then
                        str = str.Substring(i + 4).TrimStart(New Char() {})
                    Else
                        str = str.Substring(0, i).TrimEnd(New Char() {})
                    End If
                End If
                Audio.SpeakerSystem.speak(str, Nothing, False)
            End If

        End If

        Me.Focus()
        ' In rename mode the name box gets focus directly and SetInitialFocus is skipped.
        If renameOnly Then
            TB_Name.Focus()
            Exit Sub
        End If

        FormReader.SetInitialFocus(TB_Name)
    End Sub
    '========================================================
    Private Sub clsProperties_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        ' The controls are loaded on the first activation after init.
        If fillPending Then
            ' Cleared before filling, so a later activation does not overwrite the user's edits
            ' with values from fp.
            fillPending = False
            fill_controls()
        End If
    End Sub
    '========================================================
    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
        ' The codes mean 0 success, 1 invalid name or failed move, 2 attributes could not be set,
        ' and 3 target already exists. Each error path reloads the controls from fp, which
        ' discards the user's edits.
        Select Case change_fileprops()
            Case 0
                Me.Hide()
                RaiseEvent done()
            Case 1
                fill_controls()
                TB_Name.Focus()
                StandardDialogs.MsgBox.Show(FileManager.str.MsgInvalidFileName, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Case 2
                fill_controls()
                CB_Readonly.Focus()
                StandardDialogs.MsgBox.Show(FileManager.str.MsgInvalidAttributes, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Case 3
                fill_controls()
                TB_Name.Focus()
                StandardDialogs.MsgBox.Show(FileManager.str.MsgFileAlreadyExists, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
        End Select
    End Sub
    '========================================================
    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
        Me.Hide()
        ' Cancelling a zip or virtual item hides the form without raising done.
        If fp.isZipItem Or fp.isVirtualItem Then Exit Sub

        RaiseEvent done()
    End Sub
    '========================================================
    Private Function pathonly(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps) As String
        Dim str As String
        If fp.isZipItem Then
            If fp.zi.Directory = "" Then
                str = fp.zi.ZipFileFullname
            Else
                str = fp.zi.Directory & "\"
            End If
            str &= "\"
            Return str
        End If
        If fp.fi.Directory Is Nothing Then
            Return "\"
        End If
        str = fp.fi.Directory.FullName
        If str.Length > 1 Then str &= "\"

        Return str
    End Function
    '========================================================
    Private Sub fill_controls()
        TB_Path.Text = fp.GetPathText(False)
        TB_Name.Text = fp.name
        TB_Size.Text = fp.GetSize(True).ToString & " " & L_Byte.Text
        TB_Date.Text = fp.GetDateTimeText(False)

        ' Each box reflects one bit of fp.Attributes.
        CB_Hidden.Checked = ((fp.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden)
        CB_Readonly.Checked = ((fp.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly)
        CB_System.Checked = ((fp.Attributes And FileAttributes.System) = FileAttributes.System)

    End Sub
    '========================================================
    Private Function change_fileprops() As Integer
        Dim str As String, newpath As String

        ' Zip items report success without touching anything.
        If fp.isZipItem Then Return 0

        If Not IsProtected_Name Then
            str = TB_Name.Text.Trim()
            '-- check for invalid filename:
            If str.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then
                Return 1
            End If

            If str <> fp.name Then
                If fp.isVirtualItem Then
                    flb.FTP_rename(str)
                Else
                    Dim oldpath As String = fp.fi.FullName
                    Dim oldDirectory As DirectoryInfo = fp.fi.Directory
                    newpath = pathonly(fp) & str
                    ' A change of letter case only skips the existence check, since on a
                    ' case-insensitive file system File.Exists would find the file itself.
                    If str.ToLower() = fp.name.ToLower() Then
                        '-- nur grossschreibung ändern
                    ElseIf File.Exists(newpath) Then
                        Return 3
                    End If
                    Try
                        fp.fi.MoveTo(newpath)
                    Catch ex As Exception
                        Return 1
                    End Try
                    Try
                        ' Lists the old directory after the move. If that throws, the file is
                        ' moved back and code 1 is returned.
                        Dim f() As FileInfo = oldDirectory.GetFiles()
                    Catch ex As Exception
                        fp.fi.MoveTo(oldpath)
                        Return 1
                    End Try
                End If
            End If
        End If

        If Not fp.isVirtualItem Then
            Dim attr As FileAttributes
            '-- check for invalid attributes
            attr = fp.Attributes And CType(Not 7, FileAttributes)
            If CB_Hidden.Checked = True Then attr = attr Or FileAttributes.Hidden
            If CB_Readonly.Checked = True Then attr = attr Or FileAttributes.ReadOnly
            If CB_System.Checked = True Then attr = attr Or FileAttributes.System
            ' Compared with the file's current attributes, and written only when they differ.
            If attr <> fp.fi.Attributes Then
                Try
                    fp.fi.Attributes = attr
                Catch ex As Exception
                    Return 2
                End Try
            End If
        End If
        Return 0
    End Function
    '=======================================================
End Class
