' Passes mailto requests on to subscribers of the shared evMailto event and does no handling of
' its own.
Namespace Applications
Public Class EmailClient

#Region "Events"
    Public Shared Event evMailto(ByVal mailto As String)
#End Region

#Region "Methods"
    Public Shared Sub Mailto(ByVal mailto As String)
        RaiseEvent evMailto(mailto)
    End Sub
#End Region

End Class
End Namespace
