' Holds default English prompts for certificate warnings. OSMsgWnd passes this object with
' OSUI.xml to FormReader.LocalizeStrings_Shared and hands it to CertificateMsg.
Namespace OSUI
Public Class OSUI_Strings

    ''' <summary>
    ''' The fields are public so that the localizer and the dialog can read them by name.
    ''' </summary>
    Public error_internet_sec_cert_cn_invalid As String = "The host name in the certificate is invalid or does not match.  Do you want to continue?"
    Public error_internet_sec_cert_date_invalid As String = "The date in the certificate is invalid or has expired.  Do you want to continue?"
    Public error_internet_invalid_ca As String = "The certificate authority is invalid or incorrect.  Do you want to continue?"
    Public error_internet_sec_cert_errors As String = "The security certificate contained errors.  Do you want to continue?"
    Public error_internet_sec_cert_rev_failed As String = "Revocation information for the security certificate for this site is not available.  Do you want to continue?"

End Class
End Namespace
