Option Explicit On
Option Strict On
Public Class NewDirectory

#Region "private vars/cons/struct"

    Private actualpath As String            'if not virtual: actualpath=path, otherwise: path
    Private di As System.IO.DirectoryInfo
    Private din As System.IO.DirectoryInfo  '(expected dir)
    Private str As NewDirectory_Strings
    Private Class NewDirectory_Strings
        Public DefaultName As String = "NewFolder"
        Public MsgInvalidDirName As String = "invalid directoryname"
        Public MsgInvalidAttributes As String = "invalid attributes"
    End Class
    Public Delegate Sub done(ByVal result As DialogResult, ByVal NewDirFullname As String)
    Private Callback As done
    Private IsVirtual As Boolean = False
#End Region

#Region "public interface"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' str is set here, so DefaultName is available before Show is first called.
        MyNew()
    End Sub
    ''' <summary>
    ''' Creates the folder and enables user to change the name - folder is marked for deletion if he presses the cancel button
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="speakName"> If False the name will not be spoken, since you probable would like to read the shorty message from LVDialogs first. Otherwise if we are virtual we would like to read the name.</param>
    ''' <param name="Callback"></param>
    ''' <param name="IsVirtual">If we are virtual there is nothing to create. 
    ''' This then serves as the means of allowing users to change the name of existing resoureces on virtual Browsers.
    ''' Otherwise the users could not alter file resources on virtual drives!</param>
    ''' <remarks></remarks>
    Public Shadows Sub Show(ByVal path As String, ByVal speakName As Boolean, _
                            ByVal Callback As done, _
                            Optional ByVal IsVirtual As Boolean = False)
        Me.Callback = Callback
        Me.IsVirtual = IsVirtual

        'everything must end with a \
        If Not path.EndsWith(IO.Path.DirectorySeparatorChar) Then
            path += IO.Path.DirectorySeparatorChar
        End If

        'actualpath in every case the ..\
        actualpath = path

        ' Nothing is created on a virtual drive, so di stays Nothing.
        If IsVirtual Then
            TB_Name.Text = str.DefaultName
            Me.Focus()
            TB_Name.Focus()
            MyBase.Show()
            Return
        End If

        Dim std As String
        Dim tmp As String
        Dim int As Integer = 1
        std = path + str.DefaultName
        tmp = std
        ' Find the first unused name. With "NewFolder" taken, the conversational style tries
        ' "NewFolder (1)", "NewFolder (2)" and so on, and the other styles try "NewFolder1",
        ' "NewFolder2".
        Do Until Not IO.Directory.Exists(tmp)
            If Config.UI_Style = Config.enUI_Style.conversational Then
                tmp = std + " (" + int.ToString + ")"
            Else
                tmp = std + int.ToString
            End If

            int += 1
        Loop

        Try
            di = IO.Directory.CreateDirectory(tmp)
            If speakName AndAlso Config.UI_Style = Pronto.Config.enUI_Style.screenreader Then
                Audio.SpeakerSystem.speak(Me.Text, Nothing, False)
            End If
            Me.Focus()
            TB_Name.Focus()
            MyBase.Show()
        Catch ex As Exception
            ' Any failure during creation shows the out-of-memory message, and the callback is not
            ' called on this path.
            StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_OutOfMemory, StandardDialogs.MsgBox.enMessageType.[error])
            Me.Hide()
            Exit Sub
        End Try

    End Sub
#End Region


#Region "private methods"

    Private Sub NewDir_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The controls are refilled from di every time the form is activated, so they always show
        ' the directory's current name and attributes.
        fill_controls()
    End Sub
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoButtonCancelClick()
    End Sub
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoButtonOKClick()
    End Sub
    Private Sub DoButtonOKClick()
        Dim result As Integer
        result = change_dirprops()
        Select Case result
            Case 0
                Callback(DialogResult.OK, di.FullName)
                Me.Hide()
            Case 1
                ' Reloading from di replaces the rejected name in the text box with the
                ' directory's current name.
                fill_controls()
                TB_Name.Focus()
                StandardDialogs.MsgBox.Show(str.MsgInvalidDirName, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Case 2
                fill_controls()
                CB_Readonly.Focus()
                StandardDialogs.MsgBox.Show(str.MsgInvalidAttributes, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            ' On virtual drives the callback gets the bare typed name, not a full path.
            Case 5
                Callback(DialogResult.OK, TB_Name.Text)
                Me.Hide()
        End Select
    End Sub
    Private Sub DoButtonCancelClick()
        If Not di Is Nothing Then
            ' Only the non-virtual path sets di, so on virtual drives cancelling deletes nothing.
            di.Delete()
        End If

        Me.Hide()
        Callback(DialogResult.Cancel, "")
    End Sub
    Private Function pathonly(ByVal di As System.IO.DirectoryInfo) As String
        If di.Parent Is Nothing Then
            Return "\"
        End If

        pathonly = di.Parent.FullName
        ' A parent of "\Storage" gives "\Storage\". The root "\" already ends with the separator,
        ' so nothing is added to it.
        If pathonly.Length > 1 Then pathonly += "\"
        Return pathonly
    End Function
    Private Sub fill_controls()
        If IsVirtual Then
            TB_Path.Text = actualpath
            CB_Hidden.Enabled = False
            CB_Readonly.Enabled = False
            CB_System.Enabled = False
        Else
            TB_Name.Text = di.Name
            TB_Path.Text = pathonly(di)
            CB_Hidden.Enabled = True
            CB_Readonly.Enabled = True
            CB_System.Enabled = True
            CB_Hidden.Checked = CBool(di.Attributes And IO.FileAttributes.Hidden)
            CB_Readonly.Checked = CBool(di.Attributes And IO.FileAttributes.ReadOnly)
            CB_System.Checked = CBool(di.Attributes And IO.FileAttributes.System)
        End If

    End Sub
    ''' <summary>
    ''' Changes the properties of the file in Browser (this.di)
    ''' Does not read from TB_Path field ! (it is read only)
    ''' </summary>
    ''' <returns> 0: successfull chagnges of filename and attributes 
    ''' 1: changing filename failed, 
    ''' 2: changing attributes failed</returns>
    ''' <remarks></remarks>
    Private Function change_dirprops() As Integer
        Dim attributes As System.IO.FileAttributes
        Dim name As String = Me.TB_Name.Text
        ' This runs before the virtual check, so names on virtual drives are validated too.
        For Each invalidchar As Char In System.IO.Path.GetInvalidPathChars
            If name.IndexOf(invalidchar) >= 0 Then
                Return 1    'invalid characters in name field
            End If
        Next

        If IsVirtual Then
            Return 5
        End If
        ' di is Nothing when creating the directory failed.
        If di Is Nothing Then Return 1

        ' Separators are not among the invalid path characters, so only the last segment of the
        ' typed name is kept. For example, "a\b" becomes "b".
        If name.Trim().Length = 0 Then Return 1
        name = (New System.IO.DirectoryInfo(name)).Name

        Dim tmpfullname As String = di.FullName
        Dim parent As System.IO.DirectoryInfo = di.Parent

        If name <> di.Name Then
            Try
                di.MoveTo(pathonly(di) + name)
            Catch ex As Exception
                Return 1
            End Try

            Try
                ' Listing the parent checks that it is still readable after the rename. If it
                ' fails, the directory is moved back to its old full name.
                parent.GetDirectories()
            Catch ex As Exception
                'maybe out of space or access error - reset changes and then leave
                di.MoveTo(tmpfullname)
                Return 1
            End Try
        End If

        'set attributes
        attributes = New System.IO.FileAttributes()

        ' Only the hidden, read-only and system bits are cleared, so other bits such as Directory
        ' carry over unchanged.
        attributes = di.Attributes And (Not IO.FileAttributes.Hidden And Not IO.FileAttributes.ReadOnly And Not IO.FileAttributes.System)
        If CB_Hidden.Checked Then
            attributes = attributes Or IO.FileAttributes.Hidden
        End If
        If CB_Readonly.Checked Then
            attributes = attributes Or IO.FileAttributes.ReadOnly
        End If
        If CB_System.Checked Then
            attributes = attributes Or IO.FileAttributes.System
        End If
        'changes to filename and attributes done
        'setting attributes if we must

        If attributes <> di.Attributes Then
            ' The attributes are written only when a checkbox actually changed one of the three
            ' bits.
            Try
                di.Attributes = attributes
            Catch ex As Exception
                Return 2
            End Try
        End If

        Return 0
    End Function

    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        str = New NewDirectory_Strings()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .LocalizeStrings(str, "FileManager.xml", "")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

#End Region

End Class
