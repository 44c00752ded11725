' Loads and saves the player's playlist settings through the FormReader user-data calls against
' MediaPlayer.xml, and exposes them together with the player's string set.
Namespace Mp3Player

Public Class Options
    Public Const sDefLocFile As String = "MediaPlayer.xml"
    Public Const sStringSection As String = "Strings"
    Private oPlsOpt As PlaylistOptions = Nothing
    Private oStrings As Strings.Strings = Nothing

    Public ReadOnly Property PlaylistOptions() As PlaylistOptions
        Get
            Return oPlsOpt
        End Get
    End Property

    Public ReadOnly Property Strings() As Strings.Strings
        Get
            Return oStrings
        End Get
    End Property

    Sub New()
        oPlsOpt = New PlaylistOptions
        oStrings = New Strings.Strings
        ' The constructor loads the playlist options at once, so they are read before the object
        ' is used.
        Load(Nothing)
    End Sub

    ''' <summary>
    ''' Passing Nothing makes Load and Save act on the playlist options; any other object is read or
    ''' written in their place.
    ''' </summary>
    Sub Load(ByVal oObj As Object)
        If oObj IsNot Nothing Then
            Pronto.FormReader.ReadUserData(oObj, sDefLocFile, "")
        Else
            Pronto.FormReader.ReadUserData(oPlsOpt, sDefLocFile, "")
        End If
    End Sub

    Sub Save(ByVal oObj As Object)
        If oObj IsNot Nothing Then
            Pronto.FormReader.WriteUserData(oObj, sDefLocFile, "")
        Else
            Pronto.FormReader.WriteUserData(oPlsOpt, sDefLocFile, "")
        End If
    End Sub
End Class

''' <summary>
''' Field initializers give the values the player starts from before any user data is read into
''' them.
''' </summary>
Public Class PlaylistOptions
    Public Mp3Folder As String = "mp3"
    Public ContinuousPlay As Boolean = False
    Public AutomaticAdvance As Boolean = False
    Public RandomPlayback As Boolean = False
    Public ReverseSorting As Boolean = False
    Public SortingCriteriaIndex As Integer = 0
End Class

End Namespace
