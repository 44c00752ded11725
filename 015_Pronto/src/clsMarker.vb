' Holds one marker record, a position, an enMarkerType kind and a number that defaults to 0, set
' by the constructor and kept in public fields.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Pronto.BrailleCoding.BrailleCodeObject
Imports Pronto.Applications.RichEd

Friend Class clsMarker
    Public Sub New(ByVal pos As Integer, ByVal typ As enMarkerType, Optional ByVal num As Integer = 0)
        With Me
            .position = pos
            .type = typ
            .num = num
        End With
    End Sub
    Public position As Integer
    Public type As enMarkerType
    Public num As Integer
End Class
