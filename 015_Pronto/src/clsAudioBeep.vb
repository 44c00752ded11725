''' <summary>
''' Plays a named beep or any sound file, choosing the player by file extension: MP3 files go to an
''' MP3 player and WAV files to a sound player. Both players are created once at normal priority and
''' reused for every call.
''' </summary>
Class clsAudioBeep
    Dim sp As New Audio.SoundPlayer(Audio.enPriority.NORMAL)
    Dim mp3 As New Audio.MP3Player(Audio.MP3Player.MP3Technology.XAUDIO, Audio.enPriority.NORMAL)

    Public Sub beep(ByVal typ As Audio.enBeep, Optional ByVal unerasable As Boolean = False)
        ' The beep is looked up as "<beep folder>\<enum name>", and .mp3 wins over .wav when both
        ' exist; if neither exists, only an error line is written.
        Dim s As String = Strings.Pathes.Beep & "\" & typ.ToString
        If System.IO.File.Exists(s & ".mp3") Then
            Me.mp3.play(s & ".mp3", unerasable)
        ElseIf System.IO.File.Exists(s & ".wav") Then
            Me.sp.play(s & ".wav", unerasable)
        Else
            err_file.write("file not found: " & s & ".wav/.mp3", False)
        End If
    End Sub


    Public Sub play(ByVal filepath As String, Optional ByVal unerasable As Boolean = False)
        ' The extension is compared lowercased, so ".MP3" also matches. A missing file does nothing, and an
        ' existing file with another extension is logged.
        Dim s As String = filepath.ToLower
        If System.IO.File.Exists(filepath) Then
            If s.EndsWith(".mp3") Then
                Me.mp3.play(filepath, unerasable)
            ElseIf s.EndsWith(".wav") Then
                Me.sp.play(filepath, unerasable)
            Else
                err_file.write("file not found: " & s, False)
            End If
        End If
    End Sub

End Class
