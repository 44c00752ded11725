' Declares the settings form class with one empty checkbox handler.
Imports DirectMailClient
Imports Pronto.Controls
Public Class frmEmailClientSettings
    Private Sub chkUseRTFformat_CheckStateChanged(sender As Object, e As EventArgs)

    End Sub

End Class
