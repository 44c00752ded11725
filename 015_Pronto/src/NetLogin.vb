' A login form that a text-message protocol drives to collect network credentials and return them
' over a named message queue. ParseOsMsg expects an INIT message first, which resets and hides
' every control and records the reply queue name. Field values and a FLAGS bitmask follow, and
' ParseFlags uses the flags to choose which inputs are visible. SHOW displays the form. OK or
' Cancel writes the visible answers and a RESULT line to the queue, then hides the form.
Imports OpenNETCF.IPC
Imports System.Runtime.InteropServices
Imports Pronto.Controls

Public Class NetLogin

    ''' <summary>
    ''' Reply queue name taken from the INIT message and reopened by both buttons.
    ''' </summary>
    Private QName As String
    ''' <summary>
    ''' Bitmask from the FLAGS message, tested against the NETUI_USERPWD constants below; OK may
    ''' rewrite the save-password bit.
    ''' </summary>
    Private Flags As Int32

    Private Const NETUI_USERPWD_SAVEPWD As Int32 = 1
    Private Const NETUI_USERPWD_SHOW_SAVEPWD As Int32 = 2
    Private Const NETUI_USERPWD_SERVERLOGON As Int32 = 4
    Private Const NETUI_USERPWD_NOPWD As Int32 = 8
    Private Const NETUI_USERPWD_AUTH_FAIL As Int32 = 16
    Private Const NETUI_USERPWD_WININET As Int32 = 32
    Private Const NETUI_USERPWD_WININETPROXY As Int32 = 64
    Private Const NETUI_USERPWD_REALM As Int32 = 128

    Private WithEvents FormReader As FormReader

    Public Sub New()

        ' required for the windows form designer
        InitializeComponent()

        MyNew()

    End Sub

    Public Sub MyNew()

        'Use the FormReader to load localized strings
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("NetLogin.xml", Nothing)
            .SetDefaultButton(Me.ButtonOK)
            .SetCancelButton(Me.ButtonCancel)
        End With


    End Sub

    'Called from OSMsgWnd in WndProc when WM_SETTEXT is used to send a message
    Public Sub ParseOsMsg(ByVal msg As String)
        ' Splits on both ':' and ',' so that "NET_LOGIN:USER,bob" gives parts(1)="USER" and
        ' parts(2)="bob". A value that itself holds ':' or ',' is cut at that character. A message
        ' with no value throws on parts(2), and the Try in OSMsgWnd absorbs it.
        Dim parts() As String = msg.Split(New Char() {":"c, ","c})
        If parts.Length > 1 Then
            Select Case parts(1)
                Case "INIT"
                    Me.InitDlg()
                    ' InitDlg runs before the queue name is stored, so a later INIT replaces the
                    ' previous queue.
                    Me.QName = parts(2)
                Case "USER"
                    Me.TextBoxUsername.Text = parts(2)
                Case "PWD"
                    TextBoxPassword.Text = parts(2)
                Case "DOMAIN"
                    TextBoxDomain.Text = parts(2)
                Case "REALM"
                    TextBoxRealm.Text = parts(2)
                Case "RESOURCE"
                    ' Both boxes get the resource, so whichever one ParseFlags shows already holds
                    ' it.
                    TextBoxSite.Text = parts(2)
                    TextBoxFirewall.Text = parts(2)
                Case "FLAGS"
                    ' Non-numeric text throws FormatException here, and the controls keep their
                    ' INIT state.
                    Me.Flags = Convert.ToInt32(parts(2))
                    ParseFlags()
                Case "SHOW"
                    Me.Show()
            End Select
        End If

    End Sub

    Private Sub InitDlg()
        Dim ctrl As System.Windows.Forms.Control
        Me.Hide()
        Me.Flags = 0
        Me.TextBoxUsername.Text = ""
        Me.TextBoxPassword.Text = ""
        Me.TextBoxDomain.Text = ""
        Me.TextBoxRealm.Text = ""
        Me.TextBoxSite.Text = ""
        Me.TextBoxFirewall.Text = ""
        ' Hides every control, and ParseFlags later shows only the subset the flags call for.
        For Each ctrl In Me.Controls
            ctrl.Hide()
        Next
        Me.ButtonOK.Show()
        Me.ButtonCancel.Show()
        Me.TextBoxUsername.Focus()
    End Sub

    Private Sub ParseFlags()

        Me.TextBoxUsername.Show()
        Me.LabelUsername.Show()

        ' NOPWD shows only username and domain. Otherwise password is always shown, along with
        ' realm or domain and then firewall or site. For example, 130 (REALM+SHOW_SAVEPWD) shows
        ' username, password, realm, site and an unchecked save box.
        If ((Me.Flags And NETUI_USERPWD_NOPWD) <> 0) Then
            Me.TextBoxDomain.Show()
            Me.LabelDomain.Show()
        Else
            If ((Me.Flags And NETUI_USERPWD_REALM) <> 0) Then
                Me.TextBoxPassword.Show()
                Me.LabelPassword.Show()
                Me.TextBoxRealm.Show()
                Me.LabelRealm.Show()
                If ((Me.Flags And NETUI_USERPWD_WININETPROXY) <> 0) Then
                    Me.TextBoxFirewall.Show()
                    Me.LabelFirewall.Show()
                Else
                    Me.TextBoxSite.Show()
                    Me.LabelSite.Show()
                End If
            Else
                Me.TextBoxPassword.Show()
                Me.LabelPassword.Show()
                Me.TextBoxDomain.Show()
                Me.LabelDomain.Show()
                If ((Me.Flags And NETUI_USERPWD_WININETPROXY) <> 0) Then
                    Me.TextBoxFirewall.Show()
                    Me.LabelFirewall.Show()
                Else
                    Me.TextBoxSite.Show()
                    Me.LabelSite.Show()
                End If
            End If
        End If

        ' The save box is offered only when SHOW_SAVEPWD is set and SERVERLOGON is clear. Its tick
        ' mirrors the SAVEPWD bit.
        If ((Flags And NETUI_USERPWD_SHOW_SAVEPWD) <> 0) And ((Flags And NETUI_USERPWD_SERVERLOGON) = 0) Then
            Me.CheckBoxSavePwd.Show()
            Me.CheckBoxSavePwd.Checked = (Flags And NETUI_USERPWD_SAVEPWD) <> 0
        End If

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        Dim Q As OSUI.CEMsgQueue = New OSUI.CEMsgQueue
        ' If the queue cannot be opened, nothing is sent, but the form still hides.
        If Q.Create(Me.QName, 5000) Then
            ' Only visible inputs are returned. Realm, site and firewall text is never sent back.
            If Me.TextBoxUsername.Visible Then
                Q.Send("USER:" + Me.TextBoxUsername.Text)
            End If
            If Me.TextBoxPassword.Visible Then
                Q.Send("PWD:" + Me.TextBoxPassword.Text)
            End If
            If Me.TextBoxDomain.Visible Then
                Q.Send("DOMAIN:" + Me.TextBoxDomain.Text)
            End If
            If CheckBoxSavePwd.Visible Then
                If CheckBoxSavePwd.Checked Then
                    ' Changes only bit 1 and keeps the others, so Flags=2 with the box ticked is
                    ' sent as "FLAGS:3".
                    Me.Flags = Me.Flags Or NETUI_USERPWD_SAVEPWD
                Else
                    Me.Flags = Me.Flags And (Not NETUI_USERPWD_SAVEPWD)
                End If
                Q.Send("FLAGS:" + Me.Flags.ToString())
            End If
            ' Sent last, after any field values.
            Q.Send("RESULT:ok")
        End If
        Me.Hide()

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click

        Dim Q As OSUI.CEMsgQueue = New OSUI.CEMsgQueue
        If Q.Create(Me.QName, 5000) Then
            Q.Send("RESULT:cancel")
        End If
        Me.Hide()

    End Sub

End Class
