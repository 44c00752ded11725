''' <summary>
''' The device's audio output: speaker mute and master volume (percent).
''' </summary>
Public Class Audio

    Private Shared _mute As Boolean

    Private Sub New()
    End Sub

    Public Shared Property Mute() As Boolean
        Get
            Return _mute
        End Get
        Set(ByVal value As Boolean)
            _mute = value
            DriverAPI.AudioMute = value
        End Set
    End Property

    ''' <summary>
    ''' 0..100; the wave output volume, the same on both channels.
    ''' </summary>
    Public Shared Property MasterVolume() As Integer
        Get
            Dim v As Integer = 0
            NativeMethods.waveOutGetVolume(IntPtr.Zero, v)
            Return CInt(((v And &HFFFF) * 100L + &H7FFF) \ &HFFFF)
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            If value > 100 Then value = 100
            Dim level As Integer = CInt(value * &HFFFFL \ 100)
            NativeMethods.waveOutSetVolume(IntPtr.Zero, (level << 16) Or level)
        End Set
    End Property

    ''' <summary>
    ''' Has the driver set the master volume from the volume knob again (after a resume).
    ''' </summary>
    Public Shared Sub SetVolFromPot()
        Dim applied As Boolean = DriverAPI.SetVolFromPot
    End Sub

End Class
