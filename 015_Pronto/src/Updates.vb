' Offers firmware and application updates that are found as readme files on the storage card. Show
' checks which of the three readme files exist, loads their text into the text boxes and enables
' the matching button pairs. FindUpdatesOnStoragecard gives the same existence check as a count.
' Each update button deletes its readme, sends a Watchdog command and then throws an
' ApplicationException that carries Exception_Msg_Exit out of the click handler.
Imports System.IO
Imports System.Text
Imports Pronto.ToolsText
Imports Pronto.Configuration
Imports Pronto.Tools

Friend Class Updates

    ''' <summary>
    ''' Shared message that every update handler puts into the exception it throws.
    ''' </summary>
    Friend Shared Exception_Msg_Exit As String = "Exit Notetaker!"
    ''' <summary>
    ''' The presence of each of these readme files is what marks an update as available.
    ''' </summary>
    Private NotetakerFile As String = Strings.Pathes.StorageCard + "\Install\readme.txt"
    Private OS5File As String = Strings.Pathes.StorageCard + "\OS5\readme.txt"
    Private BIOSFile As String = Strings.Pathes.StorageCard + "\BIOS\readme.txt"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.MyNew()
    End Sub

#Region "FormHelper"

    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            ' Both Enter and Escape map to BT_OK, which only hides the form.
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
        End With

    End Sub

    ''' <summary>
    ''' Shadows the base Show so that every time the form is displayed, the controls are refreshed
    ''' from the storage card.
    ''' </summary>
    Friend Overloads Sub Show()
        MyBase.Show()
        If (System.IO.File.Exists(NotetakerFile) = True) Then
            BT_UpdateNotetaker.Enabled = True
            TB_Notetaker.Enabled = True
            TB_Notetaker.Text = GetText(NotetakerFile)
        Else
            BT_UpdateNotetaker.Enabled = False
            TB_Notetaker.Enabled = False
        End If

        If (System.IO.File.Exists(OS5File) = True) Then
            BT_OperatingSystem.Enabled = True
            TB_OperatingSystem.Enabled = True
            TB_OperatingSystem.Text = GetText(OS5File)
        Else
            BT_OperatingSystem.Enabled = False
            TB_OperatingSystem.Enabled = False
        End If
        If (System.IO.File.Exists(BIOSFile) = True) Then
            BT_PIC.Enabled = True
            TB_PIC.Enabled = True
            TB_PIC.Text = GetText(BIOSFile)
        Else
            BT_PIC.Enabled = False
            TB_PIC.Enabled = False
        End If

        'Focus auf einen enabled button/editbox setzen
        If (TB_Notetaker.Enabled = True) Then
            TB_Notetaker.Focus()
        ElseIf (TB_OperatingSystem.Enabled = True) Then
            TB_OperatingSystem.Focus()
        ElseIf (TB_PIC.Enabled = True) Then
            TB_PIC.Focus()
        Else
            BT_OK.Focus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Gives a count from 0 to 3, with one point for each readme that exists. For example, with
    ''' only the OS5 and BIOS files present, the result is 2.
    ''' </summary>
    Friend Function FindUpdatesOnStoragecard() As Integer
        Dim Result As Integer = 0
        If (System.IO.File.Exists(NotetakerFile) = True) Then
            Result += 1
        End If
        If (System.IO.File.Exists(OS5File) = True) Then
            Result += 1
        End If
        If (System.IO.File.Exists(BIOSFile) = True) Then
            Result += 1
        End If
        FindUpdatesOnStoragecard = Result
    End Function

    Private Function GetText(ByVal filename As String) As String
        Dim Result As String = ""
        If (System.IO.File.Exists(filename) = True) Then
            ' Reads with the system default encoding unless a byte order mark says otherwise. A
            ' missing file gives an empty string.
            Dim rd As StreamReader = New StreamReader(filename, System.Text.Encoding.Default, True)
            Try
                Result = rd.ReadToEnd()
            Finally
                rd.Close()
            End Try
        End If
        GetText = Result
    End Function

    Private Sub BT_UpdateNotetaker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_UpdateNotetaker.Click
        ' Removing the readme first means that Show and FindUpdatesOnStoragecard no longer report
        ' this update. A failed delete is ignored, and the command is still sent.
        If (System.IO.File.Exists(NotetakerFile) = True) Then
            Try
                System.IO.File.Delete(NotetakerFile)
            Catch ex As Exception
            End Try
        End If
        Watchdog.SendCmd(Watchdog.enWatchdogCmd.CLEAN_UPDATE_PRONTO)
        Throw New ApplicationException(Exception_Msg_Exit)
    End Sub

    Private Sub BT_OperatingSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OperatingSystem.Click
        If (System.IO.File.Exists(OS5File) = True) Then
            Try
                System.IO.File.Delete(OS5File)
            Catch ex As Exception
            End Try
        End If
        Watchdog.SendCmd(Watchdog.enWatchdogCmd.BURN_OS5_IMAGE)
        Throw New ApplicationException(Exception_Msg_Exit)
    End Sub

    Private Sub BT_PIC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_PIC.Click
        If (System.IO.File.Exists(BIOSFile) = True) Then
            Try
                System.IO.File.Delete(BIOSFile)
            Catch ex As Exception
            End Try
        End If
        Watchdog.SendCmd(Watchdog.enWatchdogCmd.BURN_BIOS)
        Throw New ApplicationException(Exception_Msg_Exit)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Me.Hide()
    End Sub

End Class
