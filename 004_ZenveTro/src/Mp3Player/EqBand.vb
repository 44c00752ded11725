' Models one equalizer band with nine selectable steps, each mapped to a gain value (-126 to 127
' by default). Setting BandIndex clamps to 0 to 8 without any signal. Only a real in-range change
' raises OnEqBandChanged, with the band's Position and its new gain. Save and Load move the index
' and the whole gain table through its own config section, named from the band name.
Option Explicit On 

Namespace Mp3Player
    Public Class EqBandLevels
        Public Band As Integer

        ' EQ levels section
        Public Step_0, Step_1, Step_2, Step_3, _
            Step_4, Step_5, Step_6, Step_7, _
            Step_8 As Integer
    End Class

    Public Class EqBand
        Public Event OnEqBandChanged(ByVal nBandIndex As Integer, ByVal nVal As Integer)

        Public Const sBand As String = "EqBand_"

        ''' <summary>
        ''' Index of the zero entry in the default gain table; new bands start here, so Value is 0.
        ''' </summary>
        Public Const nCenterBandIndex As Integer = 4

        Public Const nMinBandIndex As Integer = 0
        Public Const nMaxBandIndex As Integer = 8

        Private nCrtBandIndex As Integer = nCenterBandIndex

        ''' <summary>
        ''' Sent as the band identifier in OnEqBandChanged; it is only set from outside, through
        ''' Position.
        ''' </summary>
        Private nBandPosition As Integer = 0
        Private arBand(nMaxBandIndex) As Integer

        Private sName As String

        Public Sub New(ByVal sName As String)
            Me.sName = sName

            ' Default gains for steps 0 to 8 are symmetric around 0 (-80/80, -40/40, -10/10),
            ' except the end values -126 and 127; Load can replace all of them.
            arBand(0) = -126
            arBand(1) = -80
            arBand(2) = -40
            arBand(3) = -10
            arBand(4) = 0
            arBand(5) = 10
            arBand(6) = 40
            arBand(7) = 80
            arBand(8) = 127
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return sName
            End Get
        End Property

        Public Property Position() As Integer
            Get
                Return nBandPosition
            End Get
            Set(ByVal nValue As Integer)
                nBandPosition = nValue
            End Set
        End Property

        Public Property BandIndex() As Integer
            Get
                Return nCrtBandIndex
            End Get
            Set(ByVal nValue As Integer)
                Dim bValueChanged As Boolean = False

                ' Out-of-range input is clamped silently, with no beep and no event, even if the
                ' stored index moves. In range, the event fires only on a real change: moving from
                ' index 4 to 5 raises (Position, 10) with the default table.
                If nValue <> nCrtBandIndex Then
                    bValueChanged = True
                End If
                If nValue < EqBand.nMinBandIndex Then
                    bValueChanged = False
                    nCrtBandIndex = EqBand.nMinBandIndex
                ElseIf nValue > EqBand.nMaxBandIndex Then
                    bValueChanged = False
                    nCrtBandIndex = EqBand.nMaxBandIndex
                Else
                    nCrtBandIndex = nValue
                End If

                If bValueChanged = True Then
                    RaiseEvent OnEqBandChanged(nBandPosition, arBand(nCrtBandIndex))
                End If
            End Set
        End Property

        Public ReadOnly Property Value() As Integer
            Get
                Return arBand(nCrtBandIndex)
            End Get
        End Property

        ''' <summary>
        ''' Snapshot of the current index and all nine gains; Load also uses it as its starting
        ''' object, so the read begins from the in-memory values.
        ''' </summary>
        Private Function CreateXmlInterfaceBandLevels() As EqBandLevels
            Dim oLev As New EqBandLevels

            oLev.Band = nCrtBandIndex
            oLev.Step_0 = arBand(0)
            oLev.Step_1 = arBand(1)
            oLev.Step_2 = arBand(2)
            oLev.Step_3 = arBand(3)
            oLev.Step_4 = arBand(4)
            oLev.Step_5 = arBand(5)
            oLev.Step_6 = arBand(6)
            oLev.Step_7 = arBand(7)
            oLev.Step_8 = arBand(8)
            Return oLev
        End Function

        Public Sub Save(ByVal sFile As String, _
                        ByVal oFR As Pronto.FormReader)
            Dim oLev As EqBandLevels = CreateXmlInterfaceBandLevels()

            ' Each band uses its own section, "EqBand_" plus its name, so the first band Equalizer
            ' builds writes to EqBand_60Hz.
            Pronto.FormReader.WriteUserData(oLev, sFile, sBand & sName)
        End Sub

        Public Sub Load(ByVal sFile As String, _
                        ByVal oFR As Pronto.FormReader)
            Dim oLev As EqBandLevels = CreateXmlInterfaceBandLevels()

            Pronto.FormReader.ReadUserData(oLev, sFile, sBand & sName)
            ' Assigned directly, bypassing BandIndex, so there is no clamping and no
            ' OnEqBandChanged here.
            nCrtBandIndex = oLev.Band
            arBand(0) = oLev.Step_0
            arBand(1) = oLev.Step_1
            arBand(2) = oLev.Step_2
            arBand(3) = oLev.Step_3
            arBand(4) = oLev.Step_4
            arBand(5) = oLev.Step_5
            arBand(6) = oLev.Step_6
            arBand(7) = oLev.Step_7
            arBand(8) = oLev.Step_8
        End Sub

        ''' <summary>
        ''' Text shown for the band, such as "1KHz:4" for a centred band; Equalizer passes this text
        ''' on in its own change event.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sName & ":" & nCrtBandIndex.ToString
        End Function


    End Class
End Namespace
