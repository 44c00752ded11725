' Holds the player's user-facing English text as public String fields on the Strings class. The
' text covers playlist and file error messages, playback state labels, media property captions and
' four sort criterion names. The fields are instance fields, not constants, so each Strings object
' carries its own values and any of them can be reassigned.
Namespace Mp3Player

Namespace Strings
    Public Class Strings
        ''' <summary>
        ''' Messages for failures when finding, reading, opening or playing from a playlist.
        ''' </summary>
        Public msg_playlist_not_found As String = "The playlist cannot be found"
        Public msg_invalid_playlist_format As String = "The playlist cannot be read"
        Public msg_cannot_open_playlist As String = "Cannot open the playlist"
        Public msg_file_not_found As String = "Cannot find this file"
        Public msg_playlist_empty As String = "The playlist is empty"

        Public msg_playback_stopped As String = "Stopped"
        Public msg_playback_paused As String = "Paused"
        Public msg_playback_playing As String = "Playing"

        Public msg_no_last_media As String = "No last media"
        Public msg_card_write_protected As String = "The card is write protected"

        Public msg_invalid_time_value As String = "Please insert a valid value"

        Public msg_invalid_media_duration As String = "Media duration is invalid"

        Public msg_server_not_initialized As String = "Server not initialized. Please contact the developers."


        ''' <summary>
        ''' Captions for media properties rather than messages.
        ''' </summary>
        Public Duration As String = "Duration"
        Public Title As String = "Title"
        Public Position As String = "Position"
        Public Channels As String = "Channels"
        Public SamplingRate As String = "Sampling Rate"
        Public Bitrate As String = "Bitrate"


        ''' <summary>
        ''' Sort criterion names in the order name, size, date, file type; a list filled in this
        ''' order gives them indices 0 to 3.
        ''' </summary>
        Public sort_name As String = "Name"
        Public sort_size As String = "Size"
        Public sort_date As String = "Date"
        Public sort_file_type As String = "File Type"


    End Class
End Namespace

End Namespace
