' Raises the shared evShow event with a path, so that subscribers can display it.
Namespace Applications
Public Class FileManager

#Region "Events"
    Public Shared Event evShow(ByVal path As String)
#End Region

#Region "Methods"
    Public Shared Sub Show(ByVal path As String)
        RaiseEvent evShow(path)
    End Sub
#End Region

End Class
End Namespace
