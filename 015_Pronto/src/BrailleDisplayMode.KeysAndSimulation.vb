' Turns key events from a Braille display into commands and runs two simulations toward the host:
' Braille keystrokes from clipboard Braille text, and HID keyboard reports from clipboard text or
' shortcut tables. init subscribes to library events that reset the key tracker, stop simulations
' and record currentChannel, which keySim uses to pick device settings from BTDeviceProps. The
' keys class holds back the first system key pressed on an idle display as a shift and keeps the
' following keys from the host. It replays the shift alone if nothing else was pressed.
' HidConverter and HidShortcut load tables from the KeySim folder, and KeyName supplies HID key
' codes.
Imports System.Collections.Generic
Imports System.Text


Partial Public Class BrailleDisplayMode

    ''' <summary>
    ''' The shared str below is built from this name when the class's shared fields initialize, and
    ''' BTDeviceProps takes its default layout from str.
    ''' </summary>
    Friend Shared XmlFile As String = "BrailleDisplay.xml"
    Shared str As New BrailleDisplayMode_Strings(BrailleDisplayMode.XmlFile)
    ''' <summary>
    ''' init sets this to usb, and it is replaced on Started and on real channel changes. keySim
    ''' passes it to BTDeviceProps.getPairedDevice to choose the delays, size limits, profile and
    ''' layout.
    ''' </summary>
    Shared currentChannel As ProntoLib.BrailleDisplayMode.Channels ' defines bluetooth or USB device

#Region "initialize Braille Display Emulation"
    ''' <summary>
    ''' Each call adds the handlers again, so a second call would run every handler twice per event.
    ''' </summary>
    Friend Shared Sub init()
        currentChannel = ProntoLib.BrailleDisplayMode.Channels.usb
        AddHandler ProntoLib.BrailleDisplayMode.Started, AddressOf BrlDispMode_Started
        AddHandler ProntoLib.BrailleDisplayMode.Stopped, AddressOf BrlDispMode_Stopped
        AddHandler ProntoLib.BrailleDisplayMode.CurrentChannelChanged, AddressOf BrlDispMode_CurrentChannelChanged

        AddHandler ProntoLib.BrailleDisplayMode.HidSimulationStatus, AddressOf BrailleDisplayMode.keySim.HidSimulationStatus
    End Sub

    ''' <summary>
    ''' A new session starts with the key counters and the hold flag cleared, so a chord from the
    ''' previous session does not affect shortcut detection.
    ''' </summary>
    Private Shared Sub BrlDispMode_Started(ByVal channel As ProntoLib.BrailleDisplayMode.Channels, ByVal deviceName As String)
        currentChannel = channel
        keys.init()
    End Sub

    ''' <summary>
    ''' Stops both kinds of simulation when the display mode ends.
    ''' </summary>
    Private Shared Sub BrlDispMode_Stopped()
        keySim.stop()
    End Sub

    Private Shared Sub BrlDispMode_CurrentChannelChanged(ByVal channel As ProntoLib.BrailleDisplayMode.Channels, _
                                                         ByVal deviceName As String)
        ' A running simulation was started with the old channel's device settings, so it is
        ' stopped before the new channel is recorded. A repeated notification for the same channel
        ' changes nothing.
        If currentChannel <> channel Then
            keySim.stop()
            currentChannel = channel
        End If
    End Sub
#End Region


#Region "map keys to shortcuts"
    ''' <summary>
    ''' get key-events from the Braille-displays and maps them to either 
    ''' - braille-key-sim
    ''' - hid-key-sim
    ''' - MessageOut
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class keys

        ''' <summary>
        ''' These are collected since the last full release. CntK is the last key count reported,
        ''' SysC is the OR of system keys, and the others hold the OR of Braille, display and
        ''' joystick bits, with SensC keeping the latest nonzero sensor value. They feed
        ''' NoKeysCollected, and init zeroes them when the count drops to 0.
        ''' </summary>
        Private Shared CntK As Integer = 0
        Private Shared SysC As Integer = 0
        Private Shared BrailleC As Integer = 0
        Private Shared DispC As Integer = 0
        Private Shared SensC As Integer = 0
        Private Shared JoyC As Integer = 0

        ''' <summary>
        ''' flag_IsMine is set once a shift has been captured, and the chord's other keys are then
        ''' withheld from the host. flag_IsInjected is set only while OnInputChanged replays the
        ''' shift.
        ''' </summary>
        Private Shared flag_IsMine As Boolean = False
        Private Shared flag_IsInjected As Boolean = False

        ''' <summary>
        ''' The captured shift bits and the time they arrived; the replayed press reuses that
        ''' timestamp.
        ''' </summary>
        Private Shared ShiftK As Integer = 0
        Private Shared ShiftK_Timestamp As Long = 0

        ''' <summary>
        ''' Only a single captured system key produces a prefix for the shortcut table. A
        ''' combination of bits, such as 3, maps to an empty prefix, as does no shift at all.
        ''' </summary>
        Private Shared Function ShiftK_string() As String
            Select Case ShiftK
                Case 1
                    Return "S1"
                Case 2
                    Return "S2"
                Case 4
                    Return "S3"
                Case 8
                    Return "S4"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' ShiftK, ShiftK_Timestamp and flag_IsInjected are left as they are; OnSystemKeys replaces
        ''' ShiftK when a chord starts with a system key.
        ''' </summary>
        Friend Shared Sub init()
            CntK = 0
            SysC = 0
            BrailleC = 0
            DispC = 0
            SensC = 0
            JoyC = 0
            flag_IsMine = False
        End Sub


        ''' <summary>
        ''' True when the chord was the shift alone. Example: ShiftK 2 with SysC 2 and no other bits
        ''' gives true. If system key 4 was also pressed, SysC is 6 and 6 - 2 is 4, so the result is
        ''' false.
        ''' </summary>
        Private Shared Function NoKeysCollected() As Boolean
            Return (BrailleC + DispC + SensC + JoyC = 0) And (SysC - ShiftK = 0)
        End Function

        ''' <summary>
        ''' Called with the number of keys currently down. When the count reaches 0 after a
        ''' shift-only chord, the shift press and release are replayed to
        ''' Keyboard.pronto_keys_OnSysKey, and then every counter resets for the next chord. While a
        ''' captured chord is held, the count passed back by reference is lowered by one, leaving
        ''' the shift out of it. Returns False in every case.
        ''' </summary>
        Friend Shared Function OnInputChanged(ByRef KeyCnt As Integer, ByVal TimeStamp As Long) As Boolean
            If Not ProntoLib.BrailleDisplayMode.Running Then Return False

            CntK = KeyCnt
            If KeyCnt = 0 Then
                If NoKeysCollected() Then
                    ' If the replay reaches OnSystemKeys, this flag makes it return at once
                    ' instead of capturing a new shift.
                    flag_IsInjected = True
                    Keyboard.pronto_keys_OnSysKey(ShiftK, ShiftK_Timestamp)
                    Keyboard.pronto_keys_OnSysKey(0, TimeStamp)
                    flag_IsInjected = False
                End If
                ' The reset happens on every full release, whether or not the shift was replayed.
                init()
            End If

            If (flag_IsMine And KeyCnt > 0) Then
                KeyCnt -= 1
            End If

            Return False
        End Function

        ''' <summary>
        ''' Receives system-key bits by reference. A system key pressed while no other key is
        ''' counted becomes the shift: its bits and time are stored and flag_IsMine is set. After
        ''' that, its bits are removed from what is passed back and the method returns False.
        ''' Without a captured shift, it returns True.
        ''' </summary>
        Friend Shared Function OnSystemKeys(ByRef SystemKeys As Integer, ByVal TimeStamp As Long) As Boolean
            If Not ProntoLib.BrailleDisplayMode.Running Then Return False
            If flag_IsInjected Then Return False

            Dim rv As Boolean = False

            If CntK = 0 And SystemKeys <> 0 Then
                flag_IsMine = True
                ShiftK = SystemKeys
                ShiftK_Timestamp = TimeStamp
                rv = True
            End If

            SysC = SysC Or SystemKeys
            If flag_IsMine Then
                ' Example: with ShiftK 2, SystemKeys 6 is passed back as 4, keeping only the other
                ' system key.
                SystemKeys = SystemKeys And (Not ShiftK)
                rv = False
            Else
                rv = True
            End If
            Return rv
        End Function

        ''' <summary>
        ''' Records each key type's bits for NoKeysCollected; system keys are recorded only by
        ''' OnSystemKeys. Without a captured shift, the bits are also sent on to the focused channel
        ''' and True is returned. During a shift chord, they are only recorded and False is
        ''' returned.
        ''' </summary>
        Friend Shared Function OnKeys(ByVal KeyType As ProntoLib.BrailleDisplayMode.KeyTypes, _
                                      ByRef KeyBits As Integer, _
                                      ByVal TimeStamp As Long) As Boolean
            If Not ProntoLib.BrailleDisplayMode.Running Then Return False

            Dim rv As Boolean = False
            Select Case KeyType
                Case ProntoLib.BrailleDisplayMode.KeyTypes.SystemKeys
                    ' prevent to send key-value
                Case ProntoLib.BrailleDisplayMode.KeyTypes.BrailleKeys
                    BrailleC = BrailleC Or KeyBits
                Case ProntoLib.BrailleDisplayMode.KeyTypes.DisplayKeys
                    DispC = DispC Or KeyBits
                Case ProntoLib.BrailleDisplayMode.KeyTypes.sensor
                    ' Sensor values are not ORed together: the latest nonzero value is kept, and a
                    ' 0 on release does not clear it.
                    If KeyBits <> 0 Then SensC = KeyBits
                Case ProntoLib.BrailleDisplayMode.KeyTypes.joystick
                    JoyC = JoyC Or KeyBits
            End Select

            If flag_IsMine Then
                rv = False
            Else
                ProntoLib.BrailleDisplayMode.SendKeys(KeyType, KeyBits, ProntoLib.BrailleDisplayMode.Channels.CurrentFocus)
                rv = True
            End If
            Return rv
        End Function

        ''' <summary>
        ''' The lookup name is the captured shift prefix plus the key's string, so S2 and D3 give
        ''' S2D3. A match in the shortcut table starts HID simulation of its keystrokes. Otherwise,
        ''' with shift value 2, D1 starts Braille simulation, D4 starts clipboard HID simulation, D2
        ''' and D5 stop, and other keys go to AppManager as custom shortcuts. Other shift values do
        ''' nothing. Returns True whenever the display mode is running.
        ''' </summary>
        Friend Shared Function gotKeyData(ByVal ie_data As Keyboard.clsDeviceKeys) As Boolean
            If Not ProntoLib.BrailleDisplayMode.Running Then Return False

            Dim t_name As String = ie_data.DeviceKeyString()
            Dim shr As keySim.HidShortcut

            ' The combined path for an empty name is the folder itself, not a file, so the
            ' constructor falls back to the first .s2h file. The table is read again on every
            ' call.
            shr = New keySim.HidShortcut("")
            Dim ks As String = shr.getKeystroke(ShiftK_string() + t_name)

            If ks <> "" Then
                keySim.start_HID(ks)
                Return True
            End If
            If ShiftK = 1 Then
            ElseIf ShiftK = 2 Then
                Select Case t_name
                    Case "D1" ' start braille-touch-emulation
                        keySim.start_Brl()
                    Case "D2" ' stop emulation
                        keySim.stop()
                    Case "D4" ' start hid-emulation
                        keySim.start_HID()
                    Case "D5" ' stop emulation
                        keySim.stop()
                    Case Else
                        AppManager.Send_BrailleDisplayMode_CustomShortcut(ie_data)
                End Select
            Else
                ' no SHIFT, just the key
                Select Case t_name
                    Case Else ' everything else
                End Select
            End If
            Return True
        End Function

    End Class

#End Region


#Region "Key-Simulation"

    Friend Class keySim

        ''' <summary>
        ''' Does nothing while a Braille simulation runs or when no trusted device matches the
        ''' current channel. Otherwise it converts the clipboard using the device's profile and size
        ''' limit and starts with its Braille delay.
        ''' </summary>
        Public Shared Sub start_Brl()
            If ProntoLib.KeySim.Instance.IsSimulationRunning Then Exit Sub
            Dim BT As BTDeviceProps = BTDeviceProps.getPairedDevice(currentChannel)
            If BT Is Nothing Then Exit Sub
            Dim keystrokes() As UInt32 = Nothing
            getClipboardBrlData(keystrokes, BT)
            ProntoLib.KeySim.Instance.SimulationBegin(keystrokes, BT.BrlSimDelay)
        End Sub

        ''' <summary>
        ''' Does not check for a running simulation. It does nothing when no device matches, when
        ''' the clipboard text is empty or when the layout converter has no table.
        ''' </summary>
        Public Shared Sub start_HID()
            Dim BT As BTDeviceProps = BTDeviceProps.getPairedDevice(currentChannel)
            If BT Is Nothing Then Exit Sub
            Dim KeyData As Generic.List(Of Byte()) = Nothing
            getClipboardHidData(KeyData, BT)
            If KeyData Is Nothing Then Exit Sub
            ProntoLib.BrailleDisplayMode.HidSimulationBegin(KeyData, BT.HidSimDelay)
        End Sub

        ''' <summary>
        ''' Used for shortcut keystrokes. It runs even without a matching device, using 60 ms, the
        ''' same value as the HidSimDelay default.
        ''' </summary>
        Public Shared Sub start_HID(ByVal keystring As String)
            Dim BT As BTDeviceProps = BTDeviceProps.getPairedDevice(currentChannel)
            Dim delay As Integer = 60
            If Not BT Is Nothing Then delay = BT.HidSimDelay
            Dim KeyData As Generic.List(Of Byte()) = Nothing
            getKeystrokeHidData(keystring, KeyData)
            If KeyData Is Nothing Then Exit Sub
            ProntoLib.BrailleDisplayMode.HidSimulationBegin(KeyData, delay)
        End Sub


        ''' <summary>
        ''' Stops the Braille simulation if it is running and always cancels HID simulation, so
        ''' callers need not know which one is active.
        ''' </summary>
        Public Shared Sub [stop]()
            If ProntoLib.KeySim.Instance.IsSimulationRunning Then
                ProntoLib.KeySim.Instance.SimulationStop()
            End If

            ProntoLib.BrailleDisplayMode.HidSimulationCancel()
        End Sub


        ''' <summary>
        ''' Works in two passes. The first cuts the clipboard's Braille text to BrlSimMaxsize and
        ''' copies it to sbTxt with every whitespace character replaced by a space, while sbLatin
        ''' keeps the original whitespace in order; an LF right after a CR is dropped, so CR LF
        ''' counts once. The second pass turns each character of sbTxt into strokes, each followed
        ''' by 0.
        ''' </summary>
        Private Shared Sub getClipboardBrlData(ByRef keystrokes() As UInt32, ByVal BTsettings As BTDeviceProps)
            ' find real number of braille and non-braille characters
            Dim brlcount As Integer = 0
            Dim brClp As BrailleCoding.BrailleCodeObject = Nothing
            Dim NonBrailleCharCount As Integer = 0
            Dim c As Char

            Dim clipText As String = Tools.Clipboard.GetBraille(brClp)
            If clipText.Length > BTsettings.BrlSimMaxsize Then
                clipText = clipText.Substring(0, BTsettings.BrlSimMaxsize)
            End If

            ' Select only the non-braille-chars: ####concept might be extended for various cases
            Dim sbTxt As New System.Text.StringBuilder(clipText.Length)
            Dim sbLatin As New System.Text.StringBuilder(clipText.Length)
            Dim oldchar As Char = " "c
            Dim _code As Integer
            For Each c In clipText
                _code = AscW(c)
                ' U+2800 to U+28FF is the Unicode Braille Patterns block; the low byte of a code
                ' point there is its dot bit pattern.
                If _code >= &H2800 AndAlso _code <= &H28FF Then
                    ' c is braille
                    brlcount += 1
                    sbTxt.Append(c)
                ElseIf Char.IsWhiteSpace(c) Then
                    If (CStr(c) = vbLf) And (CStr(oldchar) = vbCr) Then
                        ' suppress
                    Else
                        'in der linkeren spalte: chr(10) weglassen, chr(13)=vbcr stehen lassen.
                        sbLatin.Append(c)
                        ' Every space written to sbTxt has exactly one sbLatin entry, in the same
                        ' order, which keeps LatinArrayPointer in step during the second pass.
                        sbTxt.Append(" "c)
                    End If
                Else
                    NonBrailleCharCount += 1
                    sbTxt.Append(c)
                End If
                oldchar = c
            Next

            ' set converters
            Dim BrlConv As New keySim.BrlConverter(BTsettings.BrlSimProfile)

            ' build brlinput
            Dim brlinp As New Generic.List(Of UInt32)
            Dim LatinArrayPointer As Integer = 0
            Dim s As String = sbTxt.ToString()
            Dim cdot As Char, adot As Integer
            Dim cdotCntr As Integer
            For Each cdot In s
                adot = AscW(cdot)
                cdotCntr = 0
                If adot >= &H2800 AndAlso adot <= &H28FF Then
                    'Braille: copy
                    brlinp.Add(Convert.ToUInt32(adot And &HFF)) ' cut upper bits
                    brlinp.Add(0)
                ElseIf cdot = " " Then
                    ' append:
                    Select Case sbLatin(LatinArrayPointer)
                        ' The original whitespace character picks the profile sequence. Form feed
                        ' and tab take ff and tab, and any other whitespace, such as a
                        ' non-breaking space, takes def.
                        Case " "c 'spc
                            brlinp.AddRange(BrlConv.spc)
                        ' An LF not preceded by CR survives the first pass and also maps to cr.
                        Case vbCr, vbLf 'cr
                            brlinp.AddRange(BrlConv.cr)
                        Case Chr(12) ' ff
                            brlinp.AddRange(BrlConv.ff)
                        Case Chr(9) ' tab
                            brlinp.AddRange(BrlConv.tab)
                        Case Else 'def
                            brlinp.AddRange(BrlConv.def)
                    End Select
                    LatinArrayPointer += 1
                Else
                    ' Other non-whitespace characters outside the Braille block are converted by
                    ' the Braille table, and each is followed by 0 like the other strokes.
                    brlinp.Add(Convert.ToUInt32(Braille.Tables.char_to_dots(cdot)))
                    brlinp.Add(0)
                End If
            Next
            keystrokes = brlinp.ToArray()
        End Sub

        ''' <summary>
        ''' Reads plain Unicode clipboard text, limits it to HidSimMaxsize characters and converts
        ''' it with the device's keyboard layout table. hid stays Nothing when there is no text or
        ''' no table, and start_HID checks for that.
        ''' </summary>
        Private Shared Sub getClipboardHidData(ByRef hid As Generic.List(Of Byte()), _
                                               ByVal BTsettings As BTDeviceProps)
            ' makes a unicode-hid table convertion
            Dim clipText As String = Tools.Clipboard.GetData(Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)
            If clipText.Length <= 0 Then
                hid = Nothing
                Exit Sub
            ElseIf clipText.Length > BTsettings.HidSimMaxsize Then
                clipText = clipText.Substring(0, BTsettings.HidSimMaxsize)
            End If

            Dim conv As New keySim.HidConverter(BTsettings.HidSimKbdLayout)
            If conv.exists() = False Then hid = Nothing : Exit Sub
            hid = New Generic.List(Of Byte())
            conv.getHID(clipText, hid)
        End Sub

        ''' <summary>
        ''' For an empty keystroke string, hid is left as passed (Nothing in start_HID), so no
        ''' simulation starts.
        ''' </summary>
        Private Shared Sub getKeystrokeHidData(ByVal keystrokes As String, ByRef hid As Generic.List(Of Byte()))
            ' makes a hid table convertion of the keystrokes
            If keystrokes = "" Then Exit Sub ' no such shortcut
            hid = New Generic.List(Of Byte())
            keySim.HidConverter.getHidFromKeystrokes(keystrokes, hid)
        End Sub


        ''' <summary>
        ''' Handles HID simulation status events from the library; every status value, including 1,
        ''' is accepted without action.
        ''' </summary>
        Friend Shared Sub HidSimulationStatus(ByVal msgID As ProntoLib.BrailleDisplayMode.HID_MSG_ID)
            Select Case msgID
                Case 1
            End Select
        End Sub

        ''' <summary>
        ''' stores Converting-instructions (from Unicode-characters to hid-table) 
        ''' and put a (unicode) string into array of hid-raw-Data
        ''' hid-raw-Data consist of 8 bytes: first byte=bit-flags for 
        ''' ctrl, shift, alt, gui, (ctrl,shift,alt,GUI for right side),
        ''' second byte ignored yet,
        ''' b3-b8= keys beeing pressed
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class HidConverter
            ''' <summary>
            ''' Maps a character to its keystroke string in KeyName notation; the constructor fills
            ''' it once.
            ''' </summary>
            Private dict As Generic.Dictionary(Of Char, String)
            Private placeholderKeystrokes As String = "p" ' will be replaced by the content of the entry for '?'

            ''' <summary>
            ''' Returns sorted file names without the folder, so callers combine them with the
            ''' KeySim folder, as the constructor does.
            ''' </summary>
            Public Shared Function getNames() As Generic.List(Of String)
                ' brings a sorted list of uni2hid-files
                Dim names As New Generic.List(Of String)
                Dim di As New System.IO.DirectoryInfo(Strings.Pathes.KeySim)
                If di.Exists Then
                    Dim fi As System.IO.FileInfo
                    For Each fi In di.GetFiles("*.u2h")
                        names.Add(fi.Name)
                    Next
                    names.Sort()
                End If
                Return names
            End Function

            Private Function getDefaultFilename() As String
                Return getNames()(0)
            End Function

#Region "initialize Unicode to Hid-Keyboard-Conversion Table"
            ''' <summary>
            ''' reads the file with uni2hid definitions to dict
            ''' </summary>
            ''' <param name="TableFile"></param>
            ''' <remarks></remarks>
            Public Sub New(ByVal TableFile As String)
                Dim filename As String = Strings.Pathes.KeySim + "\" + TableFile
                ' A missing table falls back to the alphabetically first .u2h file in the KeySim
                ' folder.
                If Not System.IO.File.Exists(filename) Then filename = Strings.Pathes.KeySim + "\" + getDefaultFilename()

                dict = New Generic.Dictionary(Of Char, String)
                Dim sr As New System.IO.StreamReader(filename, System.Text.Encoding.Unicode)
                Dim result As Integer
                Dim uchar As Char
                Dim keystroke As String
                Try
                Do Until sr.EndOfStream
                    Dim line As String = sr.ReadLine()

                    ' can be a comment line or a definition line
                    keystroke = ""
                    ' Lines that fail to parse or that name unknown keys are skipped, so a table
                    ' can carry comments and unusable entries. A second entry for a character
                    ' already added makes Dictionary.Add throw, and the Finally still closes the
                    ' file.
                    result = itemfromDefinition(line, uchar, keystroke)
                    Select Case result
                        Case 0 ' success!
                            dict.Add(uchar, keystroke)
                        Case 1 ' skip empty-string or comments: ok
                        Case Else ' any other: not ok
                    End Select
                Loop
                Finally
                    sr.Close()
                End Try

                keystroke = "p"
                ' When the table defines the placeholder character written in this literal, its
                ' keystrokes become the substitute for unmapped characters. Otherwise "p" remains,
                ' which KeyName maps to the space key.
                If dict.TryGetValue("�", keystroke) Then
                    placeholderKeystrokes = keystroke
                End If
            End Sub

            ''' <summary>
            ''' reads a definition line: hex-code of the unicode-char, the char, the key-strokes
            ''' </summary>
            ''' <param name="definition">Line to be processed</param>
            ''' <param name="chr">Char-value</param>
            ''' <param name="ks">Key-Strokes-String</param>
            ''' <returns>0 if success, 1 if key-strokes not valid, 2 if syntax of line is broken</returns>
            ''' <remarks></remarks>
            Public Function itemfromDefinition(ByVal definition As String, ByRef chr As Char, ByRef ks As String) As Integer
                ' returns 0 if success: Chr has Asc_Value, KS the keystroke-string
                ' returns 1 if empty-line or comment-line: evrything is ok
                ' returns 2 if syntax of line is broken: definitely error
                Dim UchAsc As Integer
                ' The line format is a hex code point, a space, a character, a space, then the
                ' keystrokes. Example: "0041 A sA" reads 65 with Pos 4 and finds spaces at 4 and
                ' 6. It yields A with keystrokes sA and returns 0, since s and A are both known
                ' keys. A code of 0 takes the literal character instead. Empty lines and lines
                ' starting with a non-hex character stop readHex at position 0 and return 2, so 1
                ' comes only from invalid keystrokes; the constructor skips both alike.
                Dim rv As Integer = 0
                chr = Nothing
                ks = ""
                Dim Uni, Pos As Integer
                Pos = 0
                UchAsc = readHex(definition, Pos) ' zero if Unicode-parsing not successful
                If Pos = 0 Then
                    rv = 2 ' Unicode surely not corresponding to standardized syntax 
                ElseIf definition.Length < Pos + 4 Then
                    rv = 2 ' length not ok
                ElseIf definition(Pos) <> " "c OrElse definition(Pos + 2) <> " "c Then
                    rv = 2 ' surely not the structure: <space><?><space>
                Else
                    If UchAsc <> 0 Then
                        chr = ChrW(UchAsc)
                    Else
                        chr = definition(Pos + 1)
                    End If
                    ks = definition.Substring(Pos + 3)
                    If checkKeyStrokes(ks) Then rv = 0 Else rv = 1
                End If
                Return rv
            End Function

            ''' <summary>
            ''' Analyses the Hex-code, returns a number and the position reached
            ''' </summary>
            ''' <param name="hx">The string</param>
            ''' <param name="pos">The start/end position for reading: end position</param>
            ''' <returns>Number read</returns>
            ''' <remarks>returns 0 if not an hex string</remarks>
            ' read hex codes until an non-hex occures
            Private Function readHex(ByVal hx As String, Optional ByRef pos As Integer = Nothing) As Integer
                ' Accumulates hex digits from pos, advancing pos past each one and stopping at the
                ' first other character, where pos is left. Example: "1F x" gives 31 with pos 2. A
                ' string with no leading hex digit returns 0 with pos still 0.
                Dim rv As Integer = 0
                If pos = Nothing Then pos = 0
                Dim ch As Char
                While pos < hx.Length
                    ch = hx(pos)
                    If ch >= "0"c AndAlso ch <= "9"c Then
                        rv = 16 * rv + (AscW(ch) - AscW("0"c))
                    ElseIf ch >= "A" AndAlso ch <= "F" Then
                        rv = 16 * rv + (10 + AscW(ch) - AscW("A"c))
                    ElseIf ch >= "a" AndAlso ch <= "f" Then
                        rv = 16 * rv + (10 + AscW(ch) - AscW("a"c))
                    Else
                        Return rv ' possibly pos is not valid
                    End If
                    pos += 1
                End While
                Return rv
            End Function

            ''' <summary>
            ''' ensures the keystrokes consist of valid key-names
            ''' </summary>
            ''' <param name="ks"></param>
            ''' <returns></returns>
            ''' <remarks>if false, chars should be excluded and ignored if written</remarks>
            Private Function checkKeyStrokes(ByVal ks As String) As Boolean
                ' Spaces separate strokes and are allowed, and every other character must be a
                ' KeyName key. '#' and '*' are not keys there, so table lines using the hex forms
                ' that getHidFromKeystrokes accepts fail this check and are skipped.
                Dim i As Char
                For Each i In ks
                    If i = " " Then Continue For
                    If Not KeyName.isValid(i) Then Return False
                Next
                Return True
            End Function

#End Region

#Region "convert unicode to hid-report"


            ''' <summary>
            ''' True once the constructor has created the dictionary, even if no line in the table
            ''' was valid.
            ''' </summary>
            Public Function exists() As Boolean
                Return (Not dict Is Nothing)
            End Function

            ''' <summary>
            ''' Makes the Conversion of Unicode to Hid
            ''' </summary>
            ''' <param name="str"></param>
            ''' <remarks></remarks>
            Public Sub getHID(ByVal str As String, ByRef hid As Generic.List(Of Byte()))
                ' Each character becomes one stroke through its table entry. An unmapped control
                ' character below space, such as a tab with no entry, is dropped. Any other
                ' unmapped character types the placeholder keystrokes.
                Dim i As Char
                Dim exist As Boolean
                Dim keystroke As String
                For Each i In str
                    exist = False
                    keystroke = ""
                    exist = dict.TryGetValue(i, keystroke)
                    If Not exist Then
                        If i < Chr(32) Then
                            Continue For
                        Else
                            keystroke = placeholderKeystrokes
                        End If
                    End If
                    getHidFromKeystrokes(keystroke, hid)
                Next
            End Sub

            ''' <summary>
            ''' Builds 8-byte keyboard reports: byte 0 holds modifier bits and bytes 2 to 7 hold up
            ''' to six key codes. A space ends a stroke, adding its report and then an all-zero
            ''' release report. Example: "cC" gives {1,0,6,0,0,0,0,0} and then zeros. "sA p" gives
            ''' {2,0,4,...}, a release, {0,0,44,...} and a release.
            ''' </summary>
            Public Shared Sub getHidFromKeystrokes(ByVal ks As String, ByRef hid As Generic.List(Of Byte()))
                Dim TokenMarker As String = "0123456789ABCDEF"
                Dim bt As Byte() = New Byte(7) {0, 0, 0, 0, 0, 0, 0, 0}
                Dim pos As Integer = 2
                Dim i As Integer
                Dim chr As Char
                For i = 0 To ks.Length - 1
                    chr = ks(i)
                    If chr = " " Then
                        hid.Add(bt)
                        hid.Add(New Byte(7) {0, 0, 0, 0, 0, 0, 0, 0})
                        bt = New Byte(7) {0, 0, 0, 0, 0, 0, 0, 0}
                        pos = 2
                    ElseIf "csaghjkl".IndexOf(chr) >= 0 Then
                        ' bitflag kbf_Ctrl,kbf_Shift,kbf_Alt,kbf_Gui,kbf_RightCtrl,kbf_RightShift,kbf_RightAlt,kbf_RightGui
                        bt(0) = bt(0) Or KeyName.toHid(chr)
                    ElseIf chr = "#" AndAlso i + 2 < ks.Length Then
                        ' hex-coded key
                        bt(pos) = Convert.ToByte(16 * TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 1))) + TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 2))))
                        ' '#' followed by two hex digits writes that raw key code into the next
                        ' slot, so "#4C" writes 76. pos stops at 7, so keys beyond the sixth keep
                        ' overwriting the last slot.
                        If pos < 7 Then pos += 1
                        ' Skips the two digits just consumed; the loop's own step moves past the
                        ' '#'.
                        i += 2
                    ElseIf chr = "*" AndAlso i + 4 < ks.Length Then
                        ' dies sind die F11....F24 hexzahlen
                        ' lower value byte goes first (CMTR style!)
                        Dim LSB_first_block As Byte() = New Byte(1) {0, 0}
                        ' '*' followed by four hex digits adds a separate 2-byte block with the
                        ' two bytes swapped, so "*1234" gives {&H34, &H12} and then {0, 0}. The
                        ' 8-byte report then restarts empty.
                        LSB_first_block(0) = Convert.ToByte(16 * TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 3))) + TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 4))))
                        LSB_first_block(1) = Convert.ToByte(16 * TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 1))) + TokenMarker.IndexOf(Char.ToUpperInvariant(ks(i + 2))))
                        hid.Add(LSB_first_block)
                        hid.Add(New Byte(1) {0, 0})
                        i += 4
                        bt = New Byte(7) {0, 0, 0, 0, 0, 0, 0, 0}
                        pos = 2
                    Else
                        ' Any other character is a key. Unknown ones give code 0, including
                        ' lowercase letters other than p and r, and a '#' or '*' too close to the
                        ' end to carry its digits.
                        bt(pos) = KeyName.toHid(chr)
                        If pos < 7 Then pos += 1
                    End If
                Next
                ' The last stroke is always closed with its report and a release, so every call
                ' adds at least two reports, even for an empty string.
                hid.Add(bt)
                hid.Add(New Byte(7) {0, 0, 0, 0, 0, 0, 0, 0}) ' added 04.02.2010
            End Sub
#End Region

            ''' <summary>
            ''' A fixed table from key characters to USB HID keyboard usage codes, laid out as a US
            ''' keyboard. Uppercase letters, digits and punctuation name physical keys, 'p' is space
            ''' and 'r' is Enter, and the modifier letters carry bit values for report byte 0.
            ''' Example: 'A' gives 4 and '1' gives 30.
            ''' </summary>
            Public Class KeyName

                ' Returns the key-code for the hid-keyboard
                ' after: http://www.usb.org/developers/devclass_docs/Hut1_11.pdf
                ' see also: http://www.freepascal.org/docs-html/rtl/keyboard/keydefinition.html
                '           http://www.freepascal.org/docs-html/rtl/keyboard/kbdcode.html

                Private Shared ReadOnly hid As Generic.Dictionary(Of Char, Byte) = initDict()

                ''' <summary>
                ''' Unknown characters give 0, which in a report's key slot means no key.
                ''' </summary>
                Public Shared Function toHid(ByVal keyChar As Char) As Byte
                    Dim rv As Byte = 0
                    If Not hid.TryGetValue(keyChar, rv) Then rv = 0
                    Return rv
                End Function


                ''' <summary>
                ''' The membership test used by checkKeyStrokes; lowercase letters other than the
                ''' modifier letters, 'p' and 'r' fail it.
                ''' </summary>
                Public Shared Function isValid(ByVal k As Char) As Boolean
                    Dim b As Byte
                    Return hid.TryGetValue(k, b)
                End Function

                Private Shared Function initDict() As Generic.Dictionary(Of Char, Byte)
                    ' Returns the key-code for the hid-keyboard
                    ' after: http://www.usb.org/developers/devclass_docs/Hut1_11.pdf
                    ' after: http://www.freepascal.org/docs-html/rtl/keyboard/keydefinition.html
                    ' for modifier-keys, the char stands for the bit postion
                    Dim dict As New Generic.Dictionary(Of Char, Byte)
                    dict.Add("`"c, 53) ' kbScan_tilde_and_backquote
                    dict.Add("1"c, 30) 'kbScan_1_and_Bang
                    dict.Add("2"c, 31) 'kbScan_2_and_At
                    dict.Add("3"c, 32) 'kbScan_3_and_Hash
                    dict.Add("4"c, 33) 'kbScan_4_and_Dollar
                    dict.Add("5"c, 34) 'kbScan_5_and_Percent
                    dict.Add("6"c, 35) 'kbScan_6_and_Caret
                    dict.Add("7"c, 36) 'kbScan_7_and_Ampersand
                    dict.Add("8"c, 37) 'kbScan_8_and_Star
                    dict.Add("9"c, 38) 'kbScan_9_and_LeftParen
                    dict.Add("0"c, 39) 'kbScan_0_and_RightParen
                    dict.Add("-"c, 45) 'kbScan_Minus_and_Underscore
                    dict.Add("="c, 46) 'kbScan_Equals_and_Plus
                    dict.Add("Q"c, 20) 'kbScan_Q
                    dict.Add("W"c, 26) 'kbScan_W
                    dict.Add("E"c, 8) 'kbScan_E
                    dict.Add("R"c, 21) 'kbScan_R
                    dict.Add("T"c, 23) 'kbScan_T
                    dict.Add("Y"c, 28) 'kbScan_Y
                    dict.Add("U"c, 24) 'kbScan_U
                    dict.Add("I"c, 12) 'kbScan_I
                    dict.Add("O"c, 18) 'kbScan_O
                    dict.Add("P"c, 19) 'kbScan_P
                    dict.Add("["c, 47) 'kbScan_OpeningBraceAndOpeningBracket 
                    dict.Add("]"c, 48) 'kbScan_ClosingBraceAndClosingBracket 
                    dict.Add("\"c, 49) 'kbScan_BackSlashAndPipe (the US-key)!
                    dict.Add("A"c, 4) 'kbScan_A
                    dict.Add("S"c, 22) 'kbScan_S
                    dict.Add("D"c, 7) 'kbScan_D
                    dict.Add("F"c, 9) 'kbScan_F
                    dict.Add("G"c, 10) 'kbScan_G
                    dict.Add("H"c, 11) 'kbScan_H
                    dict.Add("J"c, 13) 'kbScan_J
                    dict.Add("K"c, 14) 'kbScan_K
                    dict.Add("L"c, 15) 'kbScan_L
                    dict.Add(";"c, 51) 'kbScan_SemicolonAndColon 
                    dict.Add("'"c, 52) 'kbScan_SingleAndDoubleQuote 
                    dict.Add("<"c, 100) 'kbScan_EuropeTwo not in shortcut-mapping
                    dict.Add("Z"c, 29) 'kbScan_Z
                    dict.Add("X"c, 27) 'kbScan_X
                    dict.Add("C"c, 6) 'kbScan_C
                    dict.Add("V"c, 25) 'kbScan_V
                    dict.Add("B"c, 5) 'kbScan_B
                    dict.Add("N"c, 17) 'kbScan_N
                    dict.Add("M"c, 16) 'kbScan_M
                    dict.Add(","c, 54) 'kbScan_CommaAndLessThan 
                    dict.Add("."c, 55) 'kbScan_PeriodAndGreaterThan 
                    dict.Add("/"c, 56) 'kbScan_SlashAndQuestionMark 

                    dict.Add("p"c, 44) 'kbScan_Space
                    dict.Add("r"c, 40) 'kbScan_Enter
                    ' These letters are bit flags rather than key codes; getHidFromKeystrokes ORs
                    ' them into byte 0, so "cs" gives 3.
                    dict.Add("c"c, 1)  '= kbf_Ctrl
                    dict.Add("s"c, 2)  '= kbf_Shift
                    dict.Add("a"c, 4)  '= kbf_Alt  (is lalt)
                    dict.Add("g"c, 8)  '= kbf_Gui  (is lwin)
                    dict.Add("k"c, 16) '= kbf_RightCtrl 
                    dict.Add("l"c, 32) '= kbf_RightShift 
                    dict.Add("j"c, 64) '= kbf_RightAlt
                    dict.Add("h"c, 128) ' kbf_RightGui (is rwin)

                    Return dict
                End Function

            End Class
            ' End KeyName
        End Class
        ' End HidConv

#Region "read shortcut-mapping from keyboard to keystrokes to be simulated"

        ''' <summary>
        ''' Maps a shortcut name (a shift prefix plus a device key) to a keystroke string in
        ''' getHidFromKeystrokes notation, read from an .s2h table.
        ''' </summary>
        Friend Class HidShortcut
            Private dict As Generic.Dictionary(Of String, String)

            Public Shared Function getNames() As Generic.List(Of String)
                ' brings a sorted list of .s2h-files
                Dim names As New Generic.List(Of String)
                Dim di As New System.IO.DirectoryInfo(Strings.Pathes.KeySim)
                If di.Exists Then
                    Dim fi As System.IO.FileInfo
                    For Each fi In di.GetFiles("*.s2h")
                        names.Add(fi.Name)
                    Next
                    names.Sort()
                End If
                Return names
            End Function

            ''' <summary>
            ''' Empty when no .s2h file exists; the constructor then finds no file and leaves the
            ''' table empty.
            ''' </summary>
            Private Function getDefaultFilename() As String
                Dim names As Generic.List(Of String)
                names = getNames()
                If names.Count >= 1 Then
                    Return names(0)
                Else : Return ""
                End If
            End Function

            Public Sub New(ByVal TableFile As String)
                dict = New Generic.Dictionary(Of String, String)
                Dim filename As String = Strings.Pathes.KeySim + "\" + TableFile
                If Not System.IO.File.Exists(filename) Then
                    filename = Strings.Pathes.KeySim + "\" + getDefaultFilename()
                    If Not System.IO.File.Exists(filename) Then Exit Sub
                End If

                Dim sr As New System.IO.StreamReader(filename, System.Text.Encoding.Unicode)
                Try
                While Not sr.EndOfStream
                    Dim line As String = sr.ReadLine()
                    ' Only lines with a '%' at index 4 or later are used, and the text before it
                    ' is the entry; lines without one give -1 and are skipped. Example: "S2D3 cC
                    ' %copy" keeps "S2D3 cC", giving shortcut S2D3 and keystrokes cC.
                    Dim c As Integer = line.IndexOf("%")
                    If c < 4 Then Continue While
                    If c >= 0 Then line = line.Substring(0, c)
                    line = line.Trim()
                    If (line.Length < 4) Then Continue While
                    c = line.IndexOf(" ")
                    If c < 0 Then Continue While
                    Dim shortcut As String = line.Substring(0, c)
                    Dim keystroke As String = line.Substring(c).Trim()
                    ' A shortcut name needs two characters and its keystrokes at least one. A
                    ' repeated shortcut name makes Dictionary.Add throw, and the Finally still
                    ' closes the file.
                    If shortcut.Length() < 2 OrElse keystroke.Length() < 1 Then Continue While
                    dict.Add(shortcut, keystroke)
                End While
                Finally
                    sr.Close()
                End Try
            End Sub

            ''' <summary>
            ''' Returns an empty string for unknown names, which gotKeyData treats as no mapping.
            ''' </summary>
            Public Function getKeystroke(ByVal shortcut As String) As String
                Dim exist As Boolean = False
                Dim keystroke As String = ""
                exist = dict.TryGetValue(shortcut, keystroke)
                If Not exist Then Return ""
                Return keystroke
            End Function
        End Class
#End Region
    End Class
    ' END KeySim

#End Region

#Region "Strings"

    Private Class BrailleDisplayMode_Strings
        ' These strings will be included in the XmlFile and translated by the translator (.net-File)
        ' No changes should be done directly in this XmlFile
        ' This values serve as initial preset and fallback-method when problems occurs with the xml-file

        ' Fallback texts screenreader
        Public unknownDevice As String = "Unknown device"

        ' Channels and configuration-file
        Public usb As String = "usb"
        Public bt1 As String = "bt1"
        Public bt2 As String = "bt2"
        Public bt3 As String = "bt3"
        Public bt4 As String = "bt4"

        ''' <summary>
        ''' Empty for any channel value without a case; BTDeviceProps.ToString then shows
        ''' NoChannelAssigned.
        ''' </summary>
        Public Function GetChannel(ByVal channel As ProntoLib.BrailleDisplayMode.Channels) As String
            Select Case channel
                Case ProntoLib.BrailleDisplayMode.Channels.usb
                    Return usb
                Case ProntoLib.BrailleDisplayMode.Channels.Bluetooth1
                    Return bt1
                Case ProntoLib.BrailleDisplayMode.Channels.Bluetooth2
                    Return bt2
                Case ProntoLib.BrailleDisplayMode.Channels.Bluetooth3
                    Return bt3
                Case ProntoLib.BrailleDisplayMode.Channels.Bluetooth4
                    Return bt4
                Case Else
                    Return String.Empty
            End Select
        End Function

        ' Device-data
        Public startingBluetooth As String = "Starting BlueTooth..."
        Public BluetoothOff As String = "BlueTooth is off."
        ''' <summary>
        ''' Words in capitals between underscores are placeholders that callers replace, as
        ''' BTDeviceProps.ToString does with BTDeviceInfo.
        ''' </summary>
        Public DeviceConnected As String = "_CHANNEL_ _DEVICE_ connected"
        Public DeviceDisconnected As String = "_CHANNEL_ _DEVICE_ disconnected"
        Public SettingEmulationMode As String = "Setting emulation-mode..."
        Public MappedDevice As String = "(_DEVICE_)"

        Public InfoMessage As String = "_BATT_% _CHARGESTATE_ _TIME_ _DATE_"
        Public DeviceList As String = "usb: _USB_ bt1: _BT1_ bt2: _BT2_ bt3: _BT3_ bt4: _BT4_"

        Public BTDeviceInfo As String = "_NAME_ (_CHANNEL_, brl _BRLDELAY_ms, hid _HIDDELAY_ms, hid-table _HIDTABLE_)"

        Public NoChannelAssigned As String = "-"

        ' Default-values
        Public HIDKbdLayoutDefault As String = "Apple_US.u2h"
        Public HID_ConnectionError As String = "HID connection error"

        Public Sub New(ByVal XmlFile As String)
            FormReader.LocalizeStrings_Shared(Me, XmlFile, "BrailleDisplayMode_Strings", Nothing)
        End Sub
    End Class
#End Region  ' translatable strings
End Class
' END BrailleDisplayMode
