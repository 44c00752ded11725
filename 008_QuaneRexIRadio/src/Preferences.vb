' Loads and saves the user's options as XML in Pathes.User\IRadioOptions.xml through
' XmlSerializer. Its public fields, including the nested PresetStations, are what gets persisted.
Imports Pronto
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Public Class Preferences
    Public playInBackground As Boolean = True
    Public fetchAtOnceThisNumberOfRadioStations As Integer = 30
    ''' <summary>
    ''' A comma-separated list kept as one string.
    ''' </summary>
    Public listOfBitrates As String = "320, 256, 128, 96, 64, 56, 48, 40, 32, 28, 24, 16, 15, 12, 10, 8"
    Public presetStations As New PresetStations()
    Public Shared Function FromFile() As Preferences
        Dim oPref As Preferences = Nothing
        Dim sr As StreamReader = Nothing
        Dim s As XmlSerializer = Nothing
        Dim r As XmlTextReader = Nothing

        Try
            sr = New StreamReader(Path.Combine(Strings.Pathes.User, "IRadioOptions.xml"), Encoding.Default)
            s = New XmlSerializer(GetType(Preferences))
            r = New XmlTextReader(sr)
            ' With no resolver, the reader fetches no external DTDs or entities.
            r.XmlResolver = Nothing
            oPref = DirectCast(s.Deserialize(r), Preferences)
        Catch e As Exception
        Finally
            If r IsNot Nothing Then r.Close()
            If sr IsNot Nothing Then sr.Close()
            ' Any read or parse failure leaves oPref as Nothing. Defaults are then built and
            ' written at once, so a missing or corrupt file is replaced with a fresh one.
            If oPref Is Nothing Then
                oPref = New Preferences()
                oPref.SaveToFile()
            End If
        End Try
        Return oPref
    End Function
    ''' <summary>
    ''' Returns True if the write succeeded, False if an error was caught here.
    ''' </summary>
    Public Function SaveToFile() As Boolean
        Dim sw As StreamWriter = Nothing
        Dim s As XmlSerializer
        Try
            ' False overwrites the file rather than appending. Encoding.Default matches the reader
            ' in FromFile.
            sw = New StreamWriter(Path.Combine(Strings.Pathes.User, "IRadioOptions.xml"), False, Encoding.Default)
            s = New XmlSerializer(GetType(Preferences))
            s.Serialize(sw, Me)
        Catch e As Exception
            Return False
        Finally
            If sw IsNot Nothing Then sw.Close()
        End Try
        Return True
    End Function
End Class
