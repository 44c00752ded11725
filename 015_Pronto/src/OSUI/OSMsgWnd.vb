Imports System.Runtime.InteropServices

Namespace OSUI
Public Class OSMsgWnd
    Inherits Microsoft.WindowsCE.Forms.MessageWindow

    Private Initialised As Boolean = False

    Public Const WM_SETTEXT As Integer = &HC

    Public Strings As OSUI_Strings 'Strings from OSUI.xml
    Private NetLoginDlg As NetLogin

    Public Sub New()
        Me.Text = "ProntoOSMsgWnd"
        Strings = New OSUI_Strings
        FormReader.LocalizeStrings_Shared(Strings, "OSUI.xml", "", Nothing)
        ' One dialog is reused for every login prompt; INIT clears it each time.
        NetLoginDlg = New NetLogin
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        'Base is not called for handled messages, so the text we set does not appear in the titlebar
        If m.Msg = WM_SETTEXT Then
            ' The first WM_SETTEXT is passed to the base and not parsed. Only later ones are read
            ' as prompts.
            If Initialised Then
                Dim msg As String
                msg = Marshal.PtrToStringUni(m.LParam)
                Try
                    If msg.StartsWith("CERTMSG:") Then  'Certificate Dialog shown by certutil.dll/wininet.dll
                        ' Each certificate message gets a new dialog, unlike the shared login
                        ' dialog.
                        Dim CertDlg As New CertificateMsg
                        CertDlg.Show(msg, Strings)
                    ElseIf (msg.StartsWith("NET_LOGIN:")) Then  'Network login dialog
                        NetLoginDlg.ParseOsMsg(msg)
                    End If
                Catch ex As Exception
                    'ignore exceptions thrown here - just catches most malformed messages
                End Try
            Else
                Initialised = True
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

End Class
End Namespace
