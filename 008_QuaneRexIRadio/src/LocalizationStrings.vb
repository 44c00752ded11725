''' <summary>
''' Holds every user-facing text as a public field with an English default, so an instance's texts
''' can be replaced one by one. Several texts are composite format patterns whose {0}, {1} and {2}
''' placeholders are filled by String.Format. For example, Station.ToString passes name, genre and
''' bitrate to msg_StationInfoString, which with the default pattern gives "Jazz FM - Jazz,
''' 128kbps". The other texts are plain messages, and some carry one count or position in {0}.
''' </summary>
Public Class LocalizationStrings
    Public msg_PressStartMessage As String = "Press Play to start the playback of a radio station or press Scan for radio stations."
    Public msg_RadioStationNotAvailable As String = "Radio station is not available"
    Public msg_NoRadioStationsAvailable As String = "No radio stations available"
    Public msg_NoPresetRadioAtThisPosition As String = "No preset stored at position {0}"
    Public msg_UnableToSaveRadioStations As String = "Unable to save preset radio station(s)."
    Public msg_PleaseWait As String = "Please wait!"
    Public msg_UnableToFetchGenresList As String = "Unable to fetch genres list"
    Public msg_ScanningForRadioStations As String = "Fetching radio stations"
    Public msg_UnableToFetchRadioStations As String = "Unable to fetch radio stations"
    Public msg_NoGenreAvailable As String = "No genre available."
    Public msg_NoBitrateAvailable As String = "No bitrate available."
    Public msg_StationInfoString As String = "{0} - {1}, {2}kbps"
    Public msg_PresetStationsInfoString As String = "PS {0} {1}"
    Public msg_FetchNextNStations As String = "Fetch next {0} stations"
    Public msg_FetchFirstNStations As String = "Fetch first {0} stations"
    Public msg_FetchedNStations As String = "Fetched {0} stations"
    Public msg_NStationsWerePreset As String = "{0} stations were preset."
    Public msg_InternetConnectionIsNotAvailable As String = "Internet connection is not availabe"
    Public msg_UnableToPlayTheSelectedStation As String = "Unable to play the selected station."
    Public msg_NoURLProvidedForTheCustomStation As String = "No URL provided for the custom station"
    Public msg_NoNameProvidedForTheCustomStation As String = "No name provided for the custom station"
    Public msg_InvalidStationURL As String = "Invalid station URL"
    Public msg_ThisStationIsAlreadyPresentInTheList As String = "This station is already present in the list of stations, at position {0}."
End Class
