' Keeps a current volume step (0 to 10) and balance step (0 to 40), and maps each through a lookup
' table to the level that callers see. The step setters clamp out-of-range input with an error
' beep. A real change sets a save flag and raises an event carrying the mapped level. Load and the
' two Save methods move the step and the whole table to and from named sections of a user config
' file. They go through Pronto.FormReader, using the flat VolumeLevels and BalanceLevels records
' filled by reflection; saving clears the matching flag.
Option Explicit On 


Namespace Mp3Player
    ''' <summary>
    ''' Flat record exchanged with the config file: Volume holds the current step, and Step_0 to
    ''' Step_10 hold the eleven volume levels, one per table index.
    ''' </summary>
    Public Class VolumeLevels
        ' Volume levels section
        Public Volume As Integer
        Public Step_0, Step_1, Step_2, Step_3, _
            Step_4, Step_5, Step_6, Step_7, _
            Step_8, Step_9, Step_10 As Integer
    End Class

    ''' <summary>
    ''' Same layout for balance: Balance holds the current step, and Step_0 to Step_40 hold the
    ''' forty-one balance levels.
    ''' </summary>
    Public Class BalanceLevels
        ' Balance levels section
        Public Balance As Integer
        Public Step_0, Step_1, Step_2, Step_3, Step_4, _
            Step_5, Step_6, Step_7, Step_8, Step_9, Step_10, _
            Step_11, Step_12, Step_13, Step_14, Step_15, Step_16, _
            Step_17, Step_18, Step_19, Step_20, Step_21, Step_22, _
            Step_23, Step_24, Step_25, Step_26, Step_27, Step_28, _
            Step_29, Step_30, Step_31, Step_32, Step_33, Step_34, _
            Step_35, Step_36, Step_37, Step_38, Step_39, Step_40 As Integer
    End Class

    Public Class Audio

        Public Const sVolLevels As String = "Volume_Levels"
        Public Const sBalLevels As String = "Balance_Levels"

        Public Event OnVolumeChanged(ByVal nValue As Integer)
        Public Event OnBalanceChanged(ByVal nValue As Integer)

        Public Const nMinVolIndex As Integer = 0
        Public Const nMaxVolIndex As Integer = 10

        Public Const nMinBalIndex As Integer = 0
        Public Const nMaxBalIndex As Integer = 40
        ''' <summary>
        ''' Integer division gives 20, the middle of 0 to 40; the constructor starts balance here.
        ''' </summary>
        Public Const nCentBalIndex As Integer = nMaxBalIndex \ 2

        ''' <summary>
        ''' Lookup tables from step to level, each one slot larger than its max index, so volume has
        ''' 11 entries for steps 0 to 10.
        ''' </summary>
        Private arVol(CInt(nMaxVolIndex)) As Integer
        Private arBal(nMaxBalIndex) As Integer

        Private nCrtVolIndex, nCrtBalIndex As Integer
        Private bSaveVol, bSaveBal As Boolean

        Private oFR As Pronto.FormReader

        Public Sub New(ByVal oFR As Pronto.FormReader)
            Dim n As Integer = 0

            ' Default volume levels grow by 10 per step: step 0 gives 0, step 5 gives 50 and step
            ' 10 gives 100. Default balance levels are the step plus 30, so 0 to 40 map to 30 to
            ' 70, and the centre step 20 gives 50.
            For n = 0 To nMaxVolIndex
                arVol(n) = n * nMaxVolIndex
            Next n
            For n = 0 To nMaxBalIndex
                arBal(n) = n + 30
            Next n
            Me.oFR = oFR
            ' Starts at full volume (step 10, level 100) with centred balance, and nothing is
            ' marked for saving.
            nCrtVolIndex = nMaxVolIndex
            nCrtBalIndex = nCentBalIndex
            bSaveVol = False
            bSaveBal = False
        End Sub

        Public ReadOnly Property SaveBal() As Boolean
            Get
                Return bSaveBal
            End Get
        End Property

        Public ReadOnly Property SaveVol() As Boolean
            Get
                Return bSaveVol
            End Get
        End Property

        Public ReadOnly Property Volume() As Integer
            Get
                Return arVol(nCrtVolIndex)
            End Get
        End Property

        Public ReadOnly Property Balance() As Integer
            Get
                Return arBal(nCrtBalIndex)
            End Get
        End Property

        Public Property VolumeStep() As Integer
            Get
                Return nCrtVolIndex
            End Get
            Set(ByVal nValue As Integer)
                Dim bValueChanged As Boolean = False

                ' A value outside 0 to 10 is clamped to the nearer end and beeps, but the change
                ' flag is cleared. Clamping therefore never marks volume for saving or raises
                ' OnVolumeChanged, even if the stored step moved: from step 7, setting 12 leaves
                ' step 10 silently.
                If nValue <> nCrtVolIndex Then
                    bValueChanged = True
                End If
                If nValue > nMaxVolIndex Then
                    bValueChanged = False
                    nCrtVolIndex = nMaxVolIndex
                    Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
                ElseIf nValue < 0 Then
                    bValueChanged = False
                    nCrtVolIndex = 0
                    Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
                Else
                    nCrtVolIndex = nValue
                End If

                ' The event carries the mapped level, not the step: with the default table,
                ' setting step 3 raises 30.
                If bValueChanged = True Then
                    bSaveVol = True
                    RaiseEvent OnVolumeChanged(Volume)
                End If
            End Set
        End Property

        Public Property BalanceStep() As Integer
            Get
                Return nCrtBalIndex
            End Get
            Set(ByVal nValue As Integer)
                Dim bValueChanged As Boolean = False

                ' Same clamping rule as VolumeStep over 0 to 40. With default tables, setting 25
                ' marks balance for saving and raises OnBalanceChanged(55).
                If nValue <> nCrtBalIndex Then
                    bValueChanged = True
                End If
                If nValue > nMaxBalIndex Then
                    bValueChanged = False
                    nCrtBalIndex = nMaxBalIndex
                    Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
                ElseIf nValue < 0 Then
                    bValueChanged = False
                    nCrtBalIndex = 0
                    Pronto.Audio.beep(Pronto.Audio.enBeep.err, False)
                Else
                    nCrtBalIndex = nValue
                End If

                If bValueChanged = True Then
                    bSaveBal = True
                    RaiseEvent OnBalanceChanged(Balance)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Field 0 is taken as Volume, and field n receives arVol(n - 1). This depends on GetFields
        ''' returning fields in declaration order, and on VolumeLevels having one Step field per
        ''' table entry.
        ''' </summary>
        Private Function CreateXmlInterfaceVolume() As VolumeLevels
            Dim oVol As New VolumeLevels
            Dim fieldInfos() As System.Reflection.FieldInfo
            Dim n As Integer = 1

            oVol.Volume = nCrtVolIndex
            fieldInfos = oVol.GetType.GetFields
            For n = 1 To fieldInfos.Length - 1
                fieldInfos(n).SetValue(oVol, arVol(n - 1))
            Next n
            Return oVol
        End Function

        Private Function CreateXmlInterfaceBalance() As BalanceLevels
            Dim oBal As New BalanceLevels
            Dim fieldInfos() As System.Reflection.FieldInfo
            Dim n As Integer = 1

            oBal.Balance = nCrtBalIndex
            fieldInfos = oBal.GetType.GetFields
            For n = 1 To fieldInfos.Length - 1
                fieldInfos(n).SetValue(oBal, arBal(n - 1))
            Next n
            Return oBal
        End Function

        ''' <summary>
        ''' Starts from an object filled with the in-memory values, lets ReadUserData fill it from
        ''' the Volume_Levels section, then copies it back with the same field mapping. The step is
        ''' assigned directly, bypassing VolumeStep, so there is no range check, beep, event or save
        ''' flag here.
        ''' </summary>
        Private Sub LoadVolumeLevels(ByVal sCfgFile As String)
            Dim oVol As VolumeLevels = CreateXmlInterfaceVolume()
            Dim fieldInfos() As System.Reflection.FieldInfo
            Dim n As Integer = 1

            Pronto.FormReader.ReadUserData(oVol, sCfgFile, sVolLevels)
            nCrtVolIndex = oVol.Volume
            fieldInfos = oVol.GetType.GetFields
            For n = 1 To fieldInfos.Length - 1
                ' GetValue returns Object; the implicit conversion to Integer compiles because
                ' Option Strict is not on.
                arVol(n - 1) = fieldInfos(n).GetValue(oVol)
            Next n
        End Sub

        Private Sub LoadBalanceLevels(ByVal sCfgFile As String)
            Dim oBal As BalanceLevels = CreateXmlInterfaceBalance()
            Dim fieldInfos() As System.Reflection.FieldInfo
            Dim n As Integer = 1

            Pronto.FormReader.ReadUserData(oBal, sCfgFile, sBalLevels)
            nCrtBalIndex = oBal.Balance
            fieldInfos = oBal.GetType.GetFields
            For n = 1 To fieldInfos.Length - 1
                arBal(n - 1) = fieldInfos(n).GetValue(oBal)
            Next n
        End Sub

        ''' <summary>
        ''' Volume is read before balance; both come from the same file, in separate sections.
        ''' </summary>
        Public Sub Load(ByVal sCfgFile As String)
            LoadVolumeLevels(sCfgFile)
            LoadBalanceLevels(sCfgFile)
        End Sub

        Public Sub SaveVolumeLevels(ByVal sCfgFile As String)
            Dim oVolumeConnection As VolumeLevels = CreateXmlInterfaceVolume()

            Pronto.FormReader.WriteUserData(oVolumeConnection, _
                            sCfgFile, sVolLevels)
            ' Clears the flag, so SaveVol reads false until the next real step change.
            bSaveVol = False
        End Sub

        Public Sub SaveBalanceLevels(ByVal sCfgFile As String)
            Dim oBalanceConnection As BalanceLevels = CreateXmlInterfaceBalance()

            Pronto.FormReader.WriteUserData(oBalanceConnection, _
                            sCfgFile, sBalLevels)
            ' Same as volume: the current step and the whole balance table are written, then
            ' SaveBal reads false.
            bSaveBal = False
        End Sub

    End Class
End Namespace
