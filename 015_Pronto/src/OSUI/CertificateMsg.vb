Namespace OSUI

    ''' <summary>
    ''' Shows a localized certificate-error prompt and passes the user's answer back as "ok" or
    ''' "cancel" through a message queue named in the request.
    ''' </summary>
    Public Class CertificateMsg

        Private QName As String

        Public Shared IgnoreCertErrors As Boolean = False

        Public Sub Show(ByVal certMsgData As String, ByRef strings As OSUI_Strings)

            ' Both ':' and ',' split, so "req:Q1:ERROR_INTERNET_INVALID_CA" yields three parts,
            ' but any extra separator makes the request be ignored.
            Dim parts() As String = certMsgData.Split(New Char() {":"c, ","c})

            ' Message format is: [ORIGINAL_MESSAGE]:[QUEUE_NAME]:[CERT_ERROR_ID] 
            If (parts.Length <> 3) Then Return

            ' Kept in a field because MsgDone runs later as the dialog callback.
            QName = parts(1)

            Dim error_type As String = parts(2)

            ' With the shared switch on, OK is answered at once and no dialog appears.
            If IgnoreCertErrors Then
                MsgDone(DialogResult.OK)
                Return
            End If

            Dim msg As String = ""

            ' An unrecognized id leaves msg empty, yet the dialog still shows.
            Select Case error_type

                Case "ERROR_INTERNET_SEC_CERT_CN_INVALID"
                    msg = strings.error_internet_sec_cert_cn_invalid

                Case "ERROR_INTERNET_SEC_CERT_DATE_INVALID"
                    msg = strings.error_internet_sec_cert_date_invalid

                Case "ERROR_INTERNET_INVALID_CA"
                    msg = strings.error_internet_invalid_ca

                Case "ERROR_INTERNET_SEC_CERT_ERRORS"
                    msg = strings.error_internet_sec_cert_errors

                Case "ERROR_INTERNET_SEC_CERT_REV_FAILED"
                    msg = strings.error_internet_sec_cert_rev_failed

            End Select


            StandardDialogs.MsgBox.Show(msg, StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf MsgDone)

        End Sub

        Private Sub MsgDone(ByVal result As DialogResult)

            ' A new wrapper is made for each answer, so Create's already-open check never blocks,
            ' and if the queue can't be opened nothing is sent.
            Dim Q As New CEMsgQueue()

            If Q.Create(QName, Pronto.OSUI.CEMsgQueue.MAX_MSG_LEN) Then
                If result = DialogResult.OK Then
                    Q.Send("ok")
                Else
                    Q.Send("cancel")
                End If
            End If

        End Sub

    End Class


End Namespace
