''' <summary>
''' Shares the main menu, codec, utilities, version strings and log files across the program; init
''' creates Codec and Util, so any use of those two must come after it.
''' </summary>
Friend Module Globals

    Friend ProntoMenu As ProntoMainMenu

    Friend Codec As Pronto.ProntoLib2.Codec
    Friend Util As ProntoLib.Utilities

    Friend version_NoteTaker As String = ""
    Friend version_Image As String = ""
    Friend version_Firmware As String = ""

    Friend err_file As clsErrorFile
    Friend syslog_file As clsLogFile


    Friend Sub init()
        Codec = New Pronto.ProntoLib2.Codec
        Util = New ProntoLib.Utilities
    End Sub
End Module
