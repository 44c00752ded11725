''' <summary>
''' Status texts shown by the web server form; ip_address takes one {0} argument.
''' </summary>
Public Class Strings
    Public no_data As String = "No Data Available. Before selecting Start be sure that the wifi is on!"
    Public ip_address As String = "IP Address is : {0}"
End Class
