' Represents one playlist entry: its display name, its path and the last known playback position.
' SetPos stores the position and total length in seconds and derives a percentage and a display
' time, which the read-only properties expose; until SetPos runs, the duration is 0 and the time
' reads 00:00.
Imports System.Text
Imports System.IO

Namespace Mp3Player

    Public Class MediaFile

        Public Name As String
        Public Path As String
        Public Position As Integer
        Private nTotalTime As Integer
        Private nRelPos As Integer = 0
        Private nMediaTime As String = String.Empty
        Public ReadOnly Property Duration() As Integer
            Get
                Return nTotalTime
            End Get
        End Property

        Public ReadOnly Property RelPos() As Integer
            Get
                Return nRelPos
            End Get
        End Property

        Public ReadOnly Property MediaTime() As String
            Get
                Return nMediaTime
            End Get
        End Property

        ''' <summary>
        ''' Without a name, the file name minus its extension is used, so music\song.mp3 shows as
        ''' song.
        ''' </summary>
        Public Sub New(ByVal sFilePath As String, Optional ByVal sName As String = Nothing)
            If sName Is Nothing Then
                Name = System.IO.Path.GetFileNameWithoutExtension(sFilePath)
            Else
                Name = sName
            End If
            Path = sFilePath
            Position = 0
            nTotalTime = 0
            nMediaTime = "00:00"
        End Sub

        Public Sub SetPos(ByVal nPos As Integer, ByVal nTotalTime As Integer)
            Position = nPos
            Me.nTotalTime = nTotalTime
            ' A zero total skips the percentage, which would otherwise divide by zero, and resets
            ' the derived values to their initial state.
            If nTotalTime = 0 Then
                nRelPos = 0
                nMediaTime = "00:00"
            Else
                Dim nHours, nMins, nSecs As Integer
                Dim oSB As New StringBuilder
                nSecs = nPos Mod 60
                nMins = (nPos \ 60) Mod 60
                nHours = nPos \ 3600
                ' For nPos 3725 and a total of 7450 this gives 50 percent and, since hours are
                ' present, 01:02:05; positions under an hour use mm:ss, so 125 shows as 02:05.
                nRelPos = CInt((nPos * 100) / nTotalTime)
                If nHours > 0 Then
                    oSB.Append(nHours.ToString("00"))
                    oSB.Append(":")
                    oSB.Append(nMins.ToString("00"))
                    oSB.Append(":")
                    oSB.Append(nSecs.ToString("00"))
                    nMediaTime = oSB.ToString
                Else
                    oSB.Append(nMins.ToString("00"))
                    oSB.Append(":")
                    oSB.Append(nSecs.ToString("00"))
                    nMediaTime = oSB.ToString
                End If
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Shared Function Empty() As MediaFile
            Return New MediaFile("", Nothing)
        End Function

    End Class

End Namespace
