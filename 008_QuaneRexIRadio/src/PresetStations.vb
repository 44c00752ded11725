' Keeps ten preset stations plus a cursor for the current one. Only the array is serialized with
' Preferences; the cursor is XmlIgnore and so is not kept between loads.
Imports System.Xml.Serialization

Public Class PresetStations

    <XmlIgnore()> _
    Public Const nrOfPresetStations As Integer = 10

    Public presetStations As Station() = New Station(nrOfPresetStations - 1) {}
    ''' <summary>
    ''' -1 means no preset is selected yet. The setter cannot restore -1 because it clamps to 0..9.
    ''' </summary>
    Private currentStationIndexField As Integer = -1
    <XmlIgnore()> _
    Public Property currentStationIndex() As Integer
        Get
            Return currentStationIndexField
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > 9 Then
                value = 9
            End If
            currentStationIndexField = value
        End Set
    End Property

    Public Sub New()
        For i As Integer = 0 To nrOfPresetStations - 1
            ' Every slot holds a Station, so CurrentStation never yields Nothing once an index is
            ' chosen.
            presetStations(i) = New Station()
        Next
    End Sub


    Public ReadOnly Property CurrentStation() As Station
        Get
            If currentStationIndex = -1 Then
                Return Nothing
            End If
            Return presetStations(currentStationIndex)
        End Get
    End Property

    ''' <summary>
    ''' From no selection, the cursor goes to slot 0. At slot 9, 9 + 1 &lt; 10 fails and False is
    ''' returned.
    ''' </summary>
    Public Function MoveToNextPresetStation() As Boolean

        If (currentStationIndex = -1) Then

            currentStationIndex = 0

            Return True

        End If

        If (currentStationIndex + 1 < nrOfPresetStations) Then

            currentStationIndex += 1
            Return True

        End If

        Return False

    End Function

    Public Function MoveToPreviousPresetStation() As Boolean

        ' From no selection, moving back also lands on slot 0 rather than the last slot.
        If (currentStationIndex = -1) Then

            currentStationIndex = 0

            Return True

        End If

        If (currentStationIndex - 1 >= 0) Then
            currentStationIndex -= 1
            Return True

        End If
        Return False
    End Function

    Public Function StoreStation(ByVal st As Station, ByVal stNbr As Integer) As Boolean
        If st Is Nothing OrElse stNbr < 0 OrElse stNbr >= nrOfPresetStations Then
            Return False
        End If
        ' Stores a copy, so later edits to st do not change the preset.
        presetStations(stNbr) = New Station(st)
        Return True
    End Function

End Class
