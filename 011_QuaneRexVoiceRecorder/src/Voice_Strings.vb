''' <summary>
''' Holds the texts the user sees as public fields with English defaults: the voice folder name and
''' path, message texts, and format labels. RecordFormat removes stereo labels by string value, so
''' the labels it adds must still match these fields when it removes them. Msg_Invalid_Time_Value
''' takes {0} and {1}, which RecordTime fills with its minimum and maximum minutes.
''' </summary>
Public Class Voice_Strings

    Public VoiceFoldername As String = "VOICE"
    Public VoicePath As String = "\Storage Card"

    ' MsgBox strings
    Public Msg_CouldntCreateFolder As String = "could not create folder"
    Public Msg_CouldntFindStorageCard As String = "Storagecard could not be found!"

    Public MB_DeleteFile As String = "Delete _FILE_ ?"
    Public Msg_FileDeleted As String = "voicemessage deleted"
    Public Msg_CouldntDeleteFile As String = "voicemessage couldn't be deleted!"

    Public Msg_NoFileSelected As String = "no file selected"

    Public Sp_Voicerecorder As String = "voicerecorder"

    Public Msg_CardIDOverride As String = "CardID.wav exists. Override?"
    Public Msg_CardWriteProtected As String = "The card is write protected"

    Public Msg_Invalid_Time_Value As String = "Please insert a valid value between {0} and {1}"

    Public Record_Format_WAV As String = "Wave"
    Public Record_Format_MP3_96Kbs As String = "MP3_44100Hz/96kb/s"
    Public Record_Format_MP3_128Kbs As String = "MP3_44100Hz/128kb/s"
    Public Record_Format_MP3_192Kbs As String = "MP3_44100Hz/192kb/s"

    Public Record_Format_WAV_Stereo As String = "Wave Stereo"
    Public Record_Format_MP3_96Kbs_Stereo As String = "MP3_44100Hz/96kb/s Stereo"
    Public Record_Format_MP3_128Kbs_Stereo As String = "MP3_44100Hz/128kb/s Stereo"
    Public Record_Format_MP3_192Kbs_Stereo As String = "MP3_44100Hz/192kb/s Stereo"

End Class
