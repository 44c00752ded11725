''' <summary>
''' A form that shows a directory's name, path, date and Hidden/ReadOnly/System attributes and lets
''' the user change them, or only its name in rename mode. Callers use the Show overload, which
''' stores the item and list box, sets which controls are visible and editable, and leaves filling
''' the controls to the first Activated event. OK runs change_dirprops, which renames through
''' DirectoryInfo.MoveTo, or through the list box's FTP_rename for virtual items, and then writes
''' the attributes. Its result code decides whether the form raises done and hides, or refills the
''' controls and shows a message.
''' </summary>
Public Class DirProperties
    Inherits System.Windows.Forms.Form

#Region " Windows Form-Designer Code "

    Public Sub New()
        MyBase.New()

        'Dies ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Created on the first size-info click and reused for later clicks.
    ''' </summary>
    Private WithEvents frmSizeInfo As DirSizes


#End Region

    Private fp As Pronto.FormReader.clsFileListBox.clsFileProps
    Private flb As Pronto.FormReader.clsFileListBox


    ''' <summary>
    ''' Set by Show; a protected item gets a read-only name box and locked attribute boxes.
    ''' </summary>
    Private IsProtected As Boolean = False
    ''' <summary>
    ''' Set by Show just before the form is shown and cleared on activation, so the controls are
    ''' filled once per Show call.
    ''' </summary>
    Private fillPending As Boolean = False

    ''' <summary>
    ''' Raised after a successful OK, and on Cancel for ordinary directories only.
    ''' </summary>
    Public Event done()
    Private Sub MyNew()
        'Add any initialization after the InitializeComponent() call.
        FormReader = New Pronto.FormReader(Me, True)
        With FormReader
            ' Screenreader style localizes once with no mode; conversational style localizes again
            ' in Show for the chosen mode.
            If Pronto.Config.UI_Style = Pronto.Config.enUI_Style.screenreader Then
                .LocalizeControls("FileManager.xml", Nothing)
            End If
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    '###################################################################
    Private Sub DirProperties_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The controls are loaded here on the first activation after Show, not in Show.
        If fillPending Then
            ' Cleared before filling so later activations, such as returning from the size dialog,
            ' do not overwrite what the user typed.
            fillPending = False
            fill_controls()
        End If
    End Sub
    Public Overloads Sub Show(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps, ByVal flb As Pronto.FormReader.clsFileListBox, _
            ByVal renameOnly As Boolean, ByVal speakName As Boolean, ByVal IsWriteprotected As Boolean)

        'init
        Dim writeprotected(), wProtected, Mode As String
        Dim systemdirs(), sysdir As String

        Mode = Nothing

        Me.fp = fp
        Me.flb = flb

        If renameOnly Then
            L_Path.Visible = False
            TB_Path.Visible = False
            L_Date.Visible = False
            TB_Date.Visible = False
            CB_Readonly.Visible = False
            CB_Hidden.Visible = False
            CB_System.Visible = False
            BT_SizeInfo.Visible = False
            Mode = "DirRename"
        Else
            L_Path.Visible = True
            TB_Path.Visible = True
            L_Date.Visible = True
            TB_Date.Visible = True
            CB_Readonly.Visible = True
            CB_Hidden.Visible = True
            CB_System.Visible = True
            BT_SizeInfo.Visible = True
            Mode = "DirProperties"
        End If

        ' Virtual items hide size info and attribute boxes in either mode.
        If fp.isVirtualItem Then
            BT_SizeInfo.Visible = False
            CB_Readonly.Visible = False
            CB_Hidden.Visible = False
            CB_System.Visible = False
        End If
        If Pronto.Config.UI_Style = Pronto.Config.enUI_Style.conversational Then
            FormReader.LocalizeControls("FileManager.xml", Mode)
        ElseIf speakName Then
            Dim Title As String = Me.Text
            ' The title holds two titles joined by "_OR_": for "Properties _OR_ Rename", rename
            ' mode speaks "Rename" and properties mode speaks "Properties".
            Dim iAnd As Integer = Title.IndexOf("_OR_")
            If iAnd >= 0 Then
                If renameOnly Then
                    Title = Title.Substring(iAnd + 4).TrimStart()
                Else
                    Title = Title.Substring(0, iAnd).TrimEnd()
                End If
            End If
            Pronto.Audio.SpeakerSystem.speak(Title, Nothing, False)
        End If

        'is writeprotected (full-write-protected)
        systemdirs = New String() _
        {"\Network", "\Application Data", "\Program Files", "\Recycled", "\Documents and Settings", "\My Documents", "\Temp", "\Windows", _
         "\Flashdisk\Pronto", "\Flashdisk\USER", "\FlashDiskInt"}
        writeprotected = New String() _
        {"\Flashdisk", "\Storage Card", "\DiskOnChip", "\FlashDiskInt"}

        ' Checks run in order: the caller's flag, zip items, virtual items (never protected), then
        ' the path rules.
        IsProtected = False
        If IsWriteprotected Then
            IsProtected = True
        ElseIf fp.isZipItem Then
            IsProtected = True
        ElseIf fp.isVirtualItem Then
            IsProtected = False
        Else
            'user always is protected
            If fp.di.FullName.ToLower.StartsWith(Pronto.Strings.Pathes.User.ToLower) Then IsProtected = True
            'system-folders
            If Not IsProtected Then
                ' A case-insensitive prefix match, so subfolders are protected too, e.g.
                ' "\Windows\Fonts" matches "\Windows".
                For Each wProtected In systemdirs
                    If fp.di.FullName.ToLower.StartsWith(wProtected.ToLower) Then
                        IsProtected = True
                        Exit For
                    End If
                Next
            End If
            'root-folders
            If Not IsProtected Then
                ' An exact match, so these roots are protected but folders inside them are not.
                For Each sysdir In writeprotected
                    If fp.di.FullName.ToLower = sysdir.ToLower Then
                        IsProtected = True
                        Exit For
                    End If
                Next
            End If
        End If

        TB_Name.ReadOnly = IsProtected
        Dim writeAllowed As Boolean = Not IsProtected

        ' A virtual item may be renamed, yet its attribute boxes stay locked.
        If fp.isVirtualItem Then
            writeAllowed = False
        End If

        'Set Mode
        CB_Hidden.AutoCheck = writeAllowed
        ' When the caller passed IsWriteprotected, the ReadOnly box can still be toggled even
        ' though the others are locked.
        CB_Readonly.AutoCheck = writeAllowed Or IsWriteprotected
        CB_System.AutoCheck = writeAllowed

        Me.Focus()
        If renameOnly Then
            TB_Name.Focus()
        Else
            FormReader.SetInitialFocus(TB_Name)
        End If
        fillPending = True
        Show()

    End Sub

    Private Sub BtSizeInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SizeInfo.Click
        ' Every click re-inits the same DirSizes form with the current item.
        If frmSizeInfo Is Nothing Then frmSizeInfo = New DirSizes
        frmSizeInfo.init(Me.fp, True)
        frmSizeInfo.Show()
    End Sub
    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
        ' Zip and virtual items close without raising done.
        If fp.isZipItem Or fp.isVirtualItem Then Return
        RaiseEvent done()
    End Sub

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' 0 means success, 1 a bad or failed name, 2 attributes that could not be set; other
        ' values from FTP_rename are ignored here.
        Select Case change_dirprops()
            Case 0 'done
                RaiseEvent done()
                Me.Hide()
            Case 1 'invalid filename
                ' Refilling resets the controls to the item's stored values, discarding the
                ' rejected input.
                fill_controls()
                TB_Name.Focus()
                Pronto.StandardDialogs.MsgBox.Show(FileManager.str.MsgInvalidDirName, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.no, Nothing)
            Case 2 'invalid attributes
                fill_controls()
                CB_Readonly.Focus()
                Pronto.StandardDialogs.MsgBox.Show(FileManager.str.MsgInvalidAttributes, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.no, Nothing)
        End Select
    End Sub

    '---------------------------------------------------------------------------------------------
    Private Function pathonly(ByVal di As System.IO.DirectoryInfo) As String
        ' A directory without a parent is the root, whose path is "\".
        If di.Parent Is Nothing Then
            pathonly = "\"
        Else
            pathonly = di.Parent.FullName
            ' Adds a separator except after the root: parent "\Storage Card" gives "\Storage
            ' Card\", parent "\" stays "\".
            If pathonly.Length > 1 Then pathonly &= "\"
            pathonly = pathonly
        End If
    End Function

    Private Sub fill_controls()
        TB_Name.Text = fp.name
        TB_Path.Text = fp.GetPathText(False)
        TB_Date.Text = fp.GetDateTimeText(False)
        ' Each box is checked only when its bit is set in the item's attributes.
        CB_Hidden.Checked = (fp.Attributes And IO.FileAttributes.Hidden) = IO.FileAttributes.Hidden
        CB_Readonly.Checked = (fp.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly
        CB_System.Checked = (fp.Attributes And IO.FileAttributes.System) = IO.FileAttributes.System
    End Sub

    Private Function change_dirprops() As Integer
        'inits
        Dim fa As IO.FileAttributes
        ' Zip items are never changed; success is reported at once.
        If fp.isZipItem Then Return 0 'done

        Dim newName As String = TB_Name.Text.Trim
        Dim di As System.IO.DirectoryInfo = fp.di

        'Check name
        If newName.IndexOfAny(System.IO.Path.GetInvalidPathChars) >= 0 Then Return 1  'name not ok
        'only name!
        Try
            ' Keeps only the last path component, so typing "a\b" renames to "b"; a name
            ' DirectoryInfo refuses returns 1.
            newName = New System.IO.DirectoryInfo(newName).Name
        Catch ex As Exception
            Return 1
        End Try

        ' Check name
        If fp.isVirtualItem Then
            ' For virtual items an unchanged name succeeds at once; otherwise FTP_rename's return
            ' value becomes the result code.
            If fp.name = newName Then
                Return 0
            Else
                Return flb.FTP_rename(newName)
            End If
        Else
            'Rename dir
            Dim DirFullName As String = di.FullName
            Dim parent As System.IO.DirectoryInfo = di.Parent
            ' The comparison is case-sensitive, so a change in letter case alone still calls
            ' MoveTo.
            If newName <> di.Name Then
                Try
                    di.MoveTo(pathonly(di) & newName)  'rename ok
                Catch ex As Exception
                    Return 1  'rename failed
                End Try
                Try
                    ' The listing is discarded; it only checks that the parent can still be listed
                    ' after the rename, and if not the rename is undone and 1 returned.
                    Dim di2() As System.IO.DirectoryInfo = parent.GetDirectories
                Catch ex As Exception ' runs into a compact framework bug
                    di.MoveTo(DirFullName)  'change back
                    Return 1
                End Try
            End If

            'Check attributes
            fa = New System.IO.FileAttributes
            ' The three editable bits are cleared and every other bit kept; e.g. Directory|Hidden
            ' with only ReadOnly checked becomes Directory|ReadOnly.
            fa = di.Attributes And Not (IO.FileAttributes.ReadOnly Or IO.FileAttributes.Hidden Or IO.FileAttributes.System)
            If CB_Hidden.Checked Then fa = fa Or IO.FileAttributes.Hidden
            If CB_Readonly.Checked Then fa = fa Or IO.FileAttributes.ReadOnly
            If CB_System.Checked Then fa = fa Or IO.FileAttributes.System
            ' Attributes are written only when they differ, so an unchanged dialog makes no
            ' attribute call.
            If fa <> di.Attributes Then
                'set attributes
                Try
                    di.Attributes = fa
                Catch ex As Exception
                    Return 2 'unable to set attributes
                End Try
            End If

            Return 0
        End If
    End Function

End Class
