' Builds ten EqBand objects named by frequency and stores them in a list, where each band's
' Position equals its list index. Band changes are forwarded as OnEqChanged with that index and
' the band's display text. Load and Save handle the enabled flag in the EqualizerStatus section
' first, then let each band, in list order, handle its own section.
Option Explicit On 


Namespace Mp3Player
    Public Class EqualizerStatus
        Public EqualizerEnabled As Boolean
    End Class

    Public Class Equalizer
        Public Const sEqStatus As String = "EqualizerStatus"

        Public Const nMinValue As Integer = -120
        Public Const nMaxValue As Integer = 120
        Public Const nNormalValue As Integer = 0

        Public Event OnEqChanged(ByVal nBandIndex As Integer, ByVal sBand As String)

        ''' <summary>
        ''' Band names; the constructor reads indexes 0 to 9, so this array needs at least ten
        ''' entries.
        ''' </summary>
        Public Levels() As String = New String() {"60Hz", "170Hz", "310Hz", "600Hz", "1KHz", _
                                                  "3KHz", "6KHz", "12KHz", "14KHz", "16KHz"}
        Private bEnabled As Boolean = False
        Public arBands As New ArrayList

        Public Property Enabled() As Boolean
            Get
                Return bEnabled
            End Get
            Set(ByVal bValue As Boolean)
                bEnabled = bValue
            End Set
        End Property

        ''' <summary>
        ''' Default indexer; an index outside 0 to 9 makes ArrayList throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Band(ByVal nIndex As Integer) As EqBand
            Get
                Return CType(arBands(nIndex), EqBand)
            End Get
        End Property

        Public ReadOnly Property Bands() As ArrayList
            Get
                Return arBands
            End Get
        End Property

        Public Sub New()
            Dim n As Integer
            Dim oBand As EqBand

            For n = 0 To 9
                oBand = New EqBand(Levels(n))
                ' ArrayList.Add returns the new item's index, so each band's Position equals its
                ' list index. OnBandChanged relies on this to find the band that raised the event.
                oBand.Position = arBands.Add(oBand)
                AddHandler oBand.OnEqBandChanged, AddressOf OnBandChanged
            Next n

        End Sub

        Public Sub OnBandChanged(ByVal nIndex As Integer, ByVal nValue As Integer)
            ' Looks up the sender by the position it reported and sends its "name:index" text
            ' along with that index.
            RaiseEvent OnEqChanged(nIndex, CType(arBands(nIndex), EqBand).ToString)
        End Sub

        Public Sub Load(ByVal sFile As String, _
                        ByVal oFR As Pronto.FormReader)
            Dim oEq As New EqualizerStatus
            Dim oEnum As IEnumerator
            Dim oBand As EqBand

            ' Pre-fills the status with the current flag before ReadUserData; the bands are then
            ' loaded one by one in list order.
            oEq.EqualizerEnabled = bEnabled
            Pronto.FormReader.ReadUserData(oEq, sFile, sEqStatus)
            bEnabled = oEq.EqualizerEnabled
            oEnum = arBands.GetEnumerator
            While oEnum.MoveNext
                oBand = CType(oEnum.Current, EqBand)
                oBand.Load(sFile, oFR)
            End While
        End Sub

        Public Sub Save(ByVal sFile As String, _
                        ByVal oFR As Pronto.FormReader)
            Dim oEq As New EqualizerStatus
            Dim oEnum As IEnumerator
            Dim oBand As EqBand

            oEq.EqualizerEnabled = bEnabled
            ' The enabled flag is written before the bands, each band going to its own section of
            ' the same file.
            Pronto.FormReader.WriteUserData(oEq, sFile, sEqStatus)
            oEnum = arBands.GetEnumerator
            While oEnum.MoveNext
                oBand = CType(oEnum.Current, EqBand)
                oBand.Save(sFile, oFR)
            End While
        End Sub

    End Class
End Namespace
