' Creates a line calculator form only when LineCalculator.XML exists in the folder returned by
' Pronto.Strings.Pathes.Localize(-1).
Imports System.IO
Imports Pronto

Public Class Loader

    Public Shared Sub load()
        If System.IO.File.Exists(Pronto.Strings.Pathes.Localize(-1) & "\LineCalculator.XML") Then
            Dim cprhcFormular As frmLineCalculator = New frmLineCalculator
        End If
    End Sub

End Class
