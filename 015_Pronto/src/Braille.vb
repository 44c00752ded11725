' Drives braille output to an internal display and at most one optional external display, and
' mirrors each line to Visual_Display and to the NewData event. A caller hands a clsBrlOutIfc to
' updateBrl, and each device asks it through GetDots for a window of the text. GetNewStartPos
' scrolls that window around the cursor, per device and per last command, and clsMyBraille then
' overlays cursor and marker dots and writes the cells. Tables holds the shared character-to-dots
' and dots-to-character tables, which init loads before any conversion, and BrailleSettings
' supplies margins, cursor styles and table names. Busy runs a background thread that animates a
' waiting message on the internal display until stop joins it, and IsBlocked suppresses both
' ordinary updates and busy messages.
Imports System.IO

Public Class Braille
    ''' <summary>
    ''' Created by init and used without a null check by updateBrl, clear_braille and showStartMsg,
    ''' so init has to run before any of them.
    ''' </summary>
    Friend Shared BrlDev_intern As clsBrlOutDev
    ''' <summary>
    ''' Nothing while no external device is set or after opening one failed; every use in this class
    ''' checks for Nothing first.
    ''' </summary>
    Friend Shared BrlDev_extern As clsBrlOutDev
    Private Shared brlsett As BrailleSettings
    ''' <summary>
    ''' Lower-cased copies of the last requested external setting. SetExtBrailleDevice stores them
    ''' even when opening fails, and DisposeExtBrailleDevice resets them to empty.
    ''' </summary>
    Private Shared BrlDevExt_conn As String = ""
    Private Shared BrlDevExt_addr As String = ""
    Private Shared BrlDevExt_prot As String = ""
    ''' <summary>
    ''' While True, updateBrl drops updates that are not flagged as braille messages, and
    ''' Busy.start, startPercent and updatePercent return at once.
    ''' </summary>
    Private Shared IsBlocked As Boolean = False

    ''' <summary>
    ''' With the default forceLoad of True the tables are read again even when the names match the
    ''' loaded ones; with False, Tables.init returns early if neither name changed.
    ''' </summary>
    Friend Shared Sub UpdateTables(Optional ByVal forceLoad As Boolean = True)
        Tables.init(BrailleSettings.TableU2B, BrailleSettings.TableB2U, forceLoad)
    End Sub
    ''' <summary>
    ''' Returns the ProntoLib device under the internal wrapper, or Nothing before init has created
    ''' it.
    ''' </summary>
    Public Shared Function GetInternalBrailleDevice() As ProntoLib.Braille
        If BrlDev_intern Is Nothing Then Return Nothing
        Return BrlDev_intern.GetProntolibBrl()
    End Function
    Public Shared Function GetExternalBrailleDevice() As ProntoLib.Braille
        If BrlDev_extern Is Nothing Then Return Nothing
        Return BrlDev_extern.GetProntolibBrl()
    End Function
    ''' <summary>
    ''' After this call a SetExtBrailleDevice with the same values builds a new device, because
    ''' nothing remains to compare against.
    ''' </summary>
    Public Shared Sub DisposeExtBrailleDevice()
        If BrlDev_extern Is Nothing = False Then
            BrlDev_extern.Dispose()
            BrlDev_extern = Nothing
        End If
        BrlDevExt_conn = ""
        BrlDevExt_addr = ""
        BrlDevExt_prot = ""
    End Sub
    ''' <summary>
    ''' Returns True when the requested device is already active or was opened now. Protocol and
    ''' connection are compared case-insensitively, the Bluetooth address exactly. A different
    ''' active device is disposed before the new one is tried, so a failed attempt returns False and
    ''' leaves no external device at all.
    ''' </summary>
    Public Shared Function SetExtBrailleDevice(ByVal protocol As String, ByVal connection As String, Optional ByVal BT_address As String = "") As Boolean
        BrlDevExt_conn = connection.ToLower
        BrlDevExt_addr = BT_address
        BrlDevExt_prot = protocol.ToLower

        If BrlDev_extern Is Nothing = False Then
            If BrlDev_extern.extBrl_protocol.ToLower = protocol.ToLower And _
               BrlDev_extern.extBrl_connection.ToLower = connection.ToLower And _
               BrlDev_extern.extBrl_BT_Address = BT_address Then
                'That device was already set.
                Return True
            End If
            'A different device is set, Dispose:
            BrlDev_extern.Dispose()
        End If

        ' The device constructor catches its own failures and reports them through Exists instead
        ' of throwing, which is why Exists is tested here.
        BrlDev_extern = New clsBrlOutDev(protocol, connection, BT_address)
        If BrlDev_extern.Exists = False Then
            BrlDev_extern = Nothing
            Return False
        End If

        Return True
    End Function

    Friend Shared Sub SaveUserData()
        'Save settings
        FormReader.WriteUserData(brlsett, "Pronto.xml", "")
    End Sub
    ''' <summary>
    ''' UpdateTables takes the table names from BrailleSettings, so it runs after the user data is
    ''' read; the internal device is created last.
    ''' </summary>
    Friend Shared Sub init()
        brlsett = New BrailleSettings
        FormReader.ReadUserData(brlsett, "Pronto.xml", "")
        UpdateTables(True)

        BrlDev_intern = New clsBrlOutDev
    End Sub
    ''' <summary>
    ''' Busy.stop ends a running non-startup animation and waits for its thread before any content
    ''' is written, so the busy thread cannot overwrite the new line. ifc is ByRef: passing Nothing
    ''' makes each device repaint the interface it showed last, and the caller's variable receives
    ''' that interface.
    ''' </summary>
    Friend Shared Sub updateBrl(ByRef ifc As clsBrlOutIfc, ByVal IsBrailleMessage As Boolean)
        Busy.stop()
        If IsBlocked And IsBrailleMessage = False Then
            Exit Sub
        End If
        BrlDev_intern.updateBrl(ifc)

        ' The internal device is always updated first; the external one gets the same interface
        ' but keeps its own window start through its BrlDevNum.
        If BrlDev_extern Is Nothing = False Then BrlDev_extern.updateBrl(ifc)
    End Sub
    Friend Shared Sub clear_braille()
        BrlDev_intern.clearLine()
        If BrlDev_extern Is Nothing = False Then BrlDev_extern.clearLine()
    End Sub
    ''' <summary>
    ''' Shows "Pronto! " followed by the internal cell count, for example "Pronto! 40", as a startup
    ''' busy message, which only Busy.stop(True) ends.
    ''' </summary>
    Friend Shared Sub showStartMsg()

        Dim msg As String

        msg = "Pronto! " & BrlDev_intern.CellCnt.ToString

        Busy.start(msg, True)
    End Sub
    Friend Shared Sub StartBlocking()
        IsBlocked = True
    End Sub
    Friend Shared Sub StopBlocking()
        IsBlocked = False
    End Sub

    ''' <summary>
    ''' Lays out words so that none is split at a line boundary of cellcnt cells; the shorter line
    ''' is padded with spaces instead. Example with cellcnt 10 and "hello world foo": "hello" plus a
    ''' space fills 6 cells, "world" would reach 11, so 4 spaces pad the line, then "world " and
    ''' "foo " fill the next 10, giving "hello     world foo ".
    ''' </summary>
    Public Shared Function FormatNoWordWrap(ByVal txt As String, ByVal cellcnt As Integer) As String
        'It seems this function will leave no leading spaces

        Dim k As String
        Dim current_line_length As Integer
        Dim sb As New Text.StringBuilder

        current_line_length = 0
        Dim words() As String = txt.Split(" "c)
        For Each k In words
            ' An empty word from two adjacent spaces has length 0 and always fits; it appends
            ' nothing, and it adds a separating space only when the line already holds text.
            If current_line_length + k.Length <= cellcnt Then
                sb.Append(k)
                current_line_length += k.Length
            Else
                'this word will be placed at next line
                '   fill line with spaces
                If current_line_length > 0 Then sb.Append(" "c, cellcnt - current_line_length)
                current_line_length = 0
                sb.Append(k)
                current_line_length = k.Length
            End If
            ' Reduces the count to the column inside the last line the word reached. A 23-letter
            ' word with cellcnt 10 leaves 3, so its trailing space goes to column 4 of the third
            ' line.
            Do While current_line_length >= cellcnt
                current_line_length -= cellcnt
            Loop
            If current_line_length > 0 Then
                sb.Append(" "c)
                current_line_length += 1
            End If
        Next k

        Return sb.ToString
        'do not forget to set margins, if appropriate
    End Function

    ''' <summary>
    ''' Wraps one display: number 0 is the internal one, 1 the external one. It turns an interface's
    ''' GetDots result into content, cursor and markers on its clsMyBraille, and raises NewData with
    ''' the same cells as characters.
    ''' </summary>
    Public Class clsBrlOutDev
        Friend MyBrl As clsMyBraille
        Friend Exists As Boolean = False
        ''' <summary>
        ''' Index into clsBrlOutIfc.StartPos, so each interface keeps a separate window start for
        ''' the internal and the external display.
        ''' </summary>
        Friend BrlDevNum As Integer
        Public Event NewData(ByVal txt As String, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
        Friend extBrl_protocol As String
        Friend extBrl_connection As String
        Friend extBrl_BT_Address As String

        ''' <summary>
        ''' input_computerbraille is given 3, the same value as input_grade2, so updateBrl shows it
        ''' with the grade-2 cursor settings.
        ''' </summary>
        Public Enum enCursorMode
            invisible
            read
            edit
            input_grade2
            input_computerbraille = 3
            brailleBusy
        End Enum

        Friend ReadOnly Property CellCnt() As Integer
            Get
                Return MyBrl.CellCnt
            End Get
        End Property
        ''' <summary>
        ''' Read only by GetNewStartPos in SameColumn mode, where it becomes the window start for
        ''' line up and line down; nothing in this class sets it.
        ''' </summary>
        Friend StartColumnForLineJumps As Integer

        ''' <summary>
        ''' The last interface shown on this device, reused when updateBrl is called with Nothing.
        ''' </summary>
        Dim Intfc As clsBrlOutIfc = Nothing
        Friend Sub New()
            MyBrl = New clsMyBraille(Me)
            Exists = True
            BrlDevNum = 0
        End Sub
        ''' <summary>
        ''' The settings are kept in their original case for the comparison in SetExtBrailleDevice;
        ''' Exists copies the result of opening the device.
        ''' </summary>
        Friend Sub New(protocol As String, connection As String, BT_Address As String)
            extBrl_protocol = protocol
            extBrl_connection = connection
            extBrl_BT_Address = BT_Address

            MyBrl = New clsMyBraille(Me, protocol, connection, BT_Address)
            Exists = MyBrl.exists

            BrlDevNum = 1
        End Sub
        ''' <summary>
        ''' Exceptions from closing the device are swallowed, so disposing a half-opened or already
        ''' closed device does not throw.
        ''' </summary>
        Friend Sub Dispose()
            Try : MyBrl.Dispose() : Catch ex As Exception : End Try
        End Sub
        ''' <summary>
        ''' After the interface is resolved, GetDots fills the cursor and marker values through its
        ''' ByRef arguments. Content is set before cursor and markers because refresh combines all
        ''' three at the end.
        ''' </summary>
        Friend Sub updateBrl(ByRef ifc As clsBrlOutIfc)
            Dim newCursorPos, cursorStart, cursorLength As Integer
            Dim newCursorMode As enCursorMode
            Dim dots() As Byte

            If ifc Is Nothing Then
                ifc = Intfc
            Else
                Intfc = ifc
            End If
            If ifc Is Nothing Then Exit Sub

            ' GetDots also stores this device's window start in the interface, which later
            ' scrolling and window jumps depend on.
            dots = ifc.GetDots(Me, newCursorPos, newCursorMode, cursorStart, cursorLength)
            SendToLCD(dots, newCursorPos, cursorStart, cursorLength)
            MyBrl.SetContent(dots)
            Select Case newCursorMode
                Case enCursorMode.invisible
                    MyBrl.SetCursor(-1, 0, False, False, 0)
                Case enCursorMode.read
                    MyBrl.SetCursor(newCursorPos, Convert.ToByte(BrailleSettings.ReadCursor_Dots), BrailleSettings.ReadCursor_Inverted, BrailleSettings.ReadCursor_Blinking, BrailleSettings.ReadCursor_Interval)
                Case enCursorMode.edit
                    MyBrl.SetCursor(newCursorPos, Convert.ToByte(BrailleSettings.EditCursor_Dots), BrailleSettings.EditCursor_Inverted, BrailleSettings.EditCursor_Blinking, BrailleSettings.EditCursor_Interval)
                Case enCursorMode.input_grade2
                    MyBrl.SetCursor(newCursorPos, Convert.ToByte(BrailleSettings.Grade2Cursor_Dots), BrailleSettings.Grade2Cursor_Inverted, BrailleSettings.Grade2Cursor_Blinking, BrailleSettings.Grade2Cursor_Interval)
                ' The busy cursor alternates between the two Busy patterns, with blinking forced
                ' on; the 1000 ms interval gives a 500 ms toggle in refresh.
                Case enCursorMode.brailleBusy
                    MyBrl.SetCursor2(newCursorPos, Busy.patterns(0), Busy.patterns(1), False, True, 1000)
            End Select

            ' Marker dots are 128, the bit dotstring_to_dots uses for dot 8, so marked cells get
            ' dot 8 added.
            MyBrl.SetMarkers(cursorStart, cursorLength, 128)
            MyBrl.refresh()

        End Sub

        ''' <summary>
        ''' Converts each cell back to a character through the B2U table, so listeners get text of
        ''' the same length as the cells, with the cursor and marker positions relative to the
        ''' window.
        ''' </summary>
        Private Sub SendToLCD(ByVal dots() As Byte, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
            Dim txt As String = ""
            Dim d As Byte

            For Each d In dots
                txt &= CChar(Tables.dots_to_char(d))
            Next

            RaiseEvent NewData(txt, curpos, mstart, mlength)
        End Sub

        Friend Sub clearLine()
            MyBrl.ClearLine()
        End Sub

        ''' <summary>
        ''' Sets a message
        ''' </summary>
        ''' <param name="message">The text to display, which will be trimmed; may not exceed the display-length</param>
        ''' <remarks></remarks>
        Friend Sub SetMessage(ByVal message As String)
            ' Markers are hidden, but MarkerDots keeps its previous value because SetMarkers is
            ' called without dots.
            With MyBrl
                .SetContent(Tables.str2dots(message, CellCnt))
                .SetCursor(-1, 0, False, False, 0)
                .SetMarkers(-1, 0)
                .refresh()
            End With
        End Sub
        ''' <summary>
        ''' With message "Wait", the text "  Wait" is translated, cell 0 is replaced by the pattern,
        ''' cell 1 stays blank and the word starts at cell 2; text beyond CellCnt is cut off.
        ''' </summary>
        Friend Sub SetBusyMessage(ByVal message As String, ByVal pattern As Byte)
            'busy message is "  patternWORD", 2 spaces are left upper blank
            Dim content() As Byte
            Dim txt As String

            txt = "  " & message
            content = Tables.str2dots(txt, CellCnt)
            content(0) = pattern
            With MyBrl
                .SetContent(content)
                .SetCursor(-1, 0, False, False, 0)
                .SetMarkers(-1, 0)
                .refresh()
            End With
        End Sub
        ''' <summary>
        ''' Writes straight to the device without changing the stored content, so the next refresh
        ''' restores the cell from the content.
        ''' </summary>
        Friend Sub SetCellImmediately(ByVal index As Integer, ByVal dots As Byte)
            MyBrl.SetCellImmediately(index, dots)
        End Sub

        ''' <summary>
        ''' Holds the state a display shows (content, cursor, markers) and composes it into the
        ''' cells written to the ProntoLib device. It also blinks the cursor with a timer and
        ''' forwards the device's key events to clsExtBrlKeys.
        ''' </summary>
        Friend Class clsMyBraille
            Public exists As Boolean = False
            Private ready As Boolean = True
            Friend WithEvents brl As ProntoLib.Braille
            Dim keyHnd As clsExtBrlKeys

            ''' <summary>
            ''' Set for the "SerialLCD_40" protocol; such a device has no ProntoLib object and
            ''' reports 40 cells.
            ''' </summary>
            Dim IsLCDDriver As Boolean = False

            'Content:
            Dim Content() As Byte
            ''' <summary>
            ''' Negative or out-of-range positions show no cursor. CursorDots2 is what the cursor
            ''' shows in the off phase of a blink.
            ''' </summary>
            Dim CursorPos As Integer   'simulate blinking cursor
            Dim CursorDots, CursorDots2 As Byte
            Dim IsInverted As Boolean = False
            Dim IsBlinking As Boolean = False
            Dim Interval As Integer

            'Marker:
            Dim MarkerDots As Byte
            Dim MarkerStart As Integer
            Dim MarkerLength As Integer
            ''' <summary>
            ''' Every cell count used for layout comes from here, so an LCD driver lays out 40 cells
            ''' even though nothing is written to a device.
            ''' </summary>
            Public ReadOnly Property CellCnt() As Integer
                Get
                    If Me.IsLCDDriver = True Then Return 40
                    Return Me.brl.CellCount
                End Get
            End Property
            ''' <summary>
            ''' exists stays False here; the wrapping internal clsBrlOutDev sets its own Exists to
            ''' True regardless.
            ''' </summary>
            Public Sub New(ByVal BrlDev As clsBrlOutDev)
                brl = New ProntoLib.Braille("INTERNAL", "INTERNAL")
            End Sub
            Friend Sub New(ByVal BrlDev As clsBrlOutDev, ByVal protocol As String, ByVal connection As String, ByVal BT_Address As String)
                Try
                    ' The LCD protocol opens no device and creates no key handler, so key events
                    ' never occur for it and refresh only feeds Visual_Display.
                    If protocol = "SerialLCD_40" Then
                        IsLCDDriver = True
                        brl = Nothing
                        exists = True
                        ready = True
                        Exit Sub
                    End If

                    ' Any exception while opening leaves exists False and brl unset; keyHnd is
                    ' created only after the device opened.
                    brl = New ProntoLib.Braille(protocol, connection)
                    exists = True
                    keyHnd = New clsExtBrlKeys(BrlDev)
                Catch ex As Exception
                    exists = False
                    Exit Sub
                End Try

            End Sub
            ''' <summary>
            ''' The blink timer is stopped first so no tick calls refresh on a disposed device.
            ''' </summary>
            Friend Sub Dispose()
                Try
                    BlinkTimer.Enabled = False
                    If Me.brl Is Nothing = False Then
                        Me.brl.Dispose()
                        Me.brl = Nothing
                    End If
                Catch ex As Exception
                End Try
            End Sub
            Dim WithEvents BlinkTimer As New Timer
            Dim BlinkON As Boolean = True
            ''' <summary>
            ''' Translating " " gives a blank first cell followed by zeros. Passing 0 as marker dots
            ''' keeps the earlier MarkerDots, but a length of 0 hides markers anyway.
            ''' </summary>
            Public Sub ClearLine()
                SetContent(Tables.str2dots(" ", Me.CellCnt))
                SetCursor(-1, 0, False, False, 0)
                SetMarkers(-1, 0, 0)
                Me.refresh()
            End Sub
            ''' <summary>
            ''' Cloning keeps later changes to the caller's array from altering what refresh shows.
            ''' </summary>
            Public Sub SetContent(ByVal dots() As Byte)
                Content = dots.Clone
            End Sub
            Public Sub SetCursor(ByVal CurPos As Integer, _
                                 ByVal Dots As Byte, _
                                 ByVal inverted As Boolean, _
                                 ByVal blinking As Boolean, _
                                 ByVal interval As Integer)
                ' A position of -1 hides the cursor in refresh, since only positions from 0 to
                ' CellCnt-1 are drawn.
                CursorPos = CurPos
                CursorDots = Dots
                CursorDots2 = 0 'only used by SetCursor2
                IsInverted = inverted
                IsBlinking = blinking
                Me.interval = interval
                ' Resetting the phase makes a new or moved cursor start visible instead of in its
                ' off phase.
                BlinkON = True
            End Sub
            ''' <summary>
            ''' For a two-phase cursor: Dots show in the on phase, Dots2 in the off phase. SetCursor
            ''' clears Dots2, so Dots2 is set after that call.
            ''' </summary>
            Public Sub SetCursor2(ByVal CurPos As Integer, _
                                  ByVal Dots As Byte, _
                                  ByVal Dots2 As Byte, _
                                  ByVal inverted As Boolean, _
                                  ByVal blinking As Boolean, _
                                  ByVal interval As Integer)
                SetCursor(CurPos, Dots, inverted, blinking, interval)
                CursorDots2 = Dots2
            End Sub
            Public Sub SetMarkers(ByVal Start As Integer, _
                                  ByVal MarkedLength As Integer, _
                                  Optional ByVal MarkDots As Byte = 0)
                MarkerStart = Start
                MarkerLength = MarkedLength
                ' 0 means keep the current marker dots, so callers that only hide or move markers
                ' need not know them.
                If MarkDots <> 0 Then MarkerDots = MarkDots
            End Sub
            ''' <summary>
            ''' Builds the cells from scratch on every call: content truncated or zero-padded to
            ''' CellCnt, dots 7 and 8 masked off when six-dot mode is on, cursor overlaid, then
            ''' markers. The same call restarts or stops the blink timer and updates Visual_Display.
            ''' </summary>
            Public Sub refresh()
                Dim x As Integer
                Dim margin As Integer
                Dim TheContent() As Byte
                If ready = False Then Exit Sub
                ReDim TheContent(Me.CellCnt - 1)
                ' Content shorter than the display is padded with empty cells; for example 30
                ' content cells on 40 cells leaves cells 30 to 39 at 0.
                margin = Content.GetUpperBound(0)
                For x = 0 To Me.CellCnt - 1
                    If x <= margin Then
                        TheContent(x) = Content(x)
                        ' 63 keeps the bits dotstring_to_dots uses for dots 1 to 6.
                        If BrailleSettings.SixDotsOnly Then
                            TheContent(x) = TheContent(x) And 63
                        End If
                    Else
                        TheContent(x) = 0
                    End If
                Next
                If (CursorPos >= 0) AndAlso (CursorPos < Me.CellCnt) Then
                    ' A non-blinking cursor always shows its on phase. An inverted cursor toggles
                    ' its dots with Xor, so a raised dot under it is lowered; a plain cursor only
                    ' adds dots with Or.
                    If Not IsBlinking Or BlinkON Then
                        If IsInverted Then
                            TheContent(CursorPos) = TheContent(CursorPos) Xor CursorDots
                        Else
                            TheContent(CursorPos) = TheContent(CursorPos) Or CursorDots
                        End If
                    Else 'If not BlinkON
                        If IsInverted Then
                            TheContent(CursorPos) = TheContent(CursorPos) Xor CursorDots2
                        Else
                            TheContent(CursorPos) = TheContent(CursorPos) Or CursorDots2
                        End If
                    End If
                End If
                ' Markers start inside the display and are cut at its right edge; with 40 cells,
                ' start 35 and length 10 mark cells 35 to 39.
                If (MarkerLength > 0) And (MarkerStart >= 0) And (MarkerStart < Me.CellCnt) Then
                    For x = MarkerStart To MarkerStart + MarkerLength - 1
                        If x >= Me.CellCnt Then Exit For
                        TheContent(x) = TheContent(x) Or MarkerDots
                    Next
                End If
                Try
                    ' Errors from the device are swallowed so a lost connection does not stop the
                    ' display logic or the Visual_Display update.
                    If Me.brl Is Nothing = False AndAlso Me.CellCnt > 1 Then
                        Me.brl.SetDots(TheContent, 0, True, False, "")
                    End If
                Catch ex As Exception
                End Try
                If IsBlinking Then
                    ' The timer toggles the phase, so half the interval per tick gives one full
                    ' on-off cycle per Interval; 1000 gives a tick every 500 ms.
                    BlinkTimer.Interval = Interval \ 2
                    BlinkTimer.Enabled = True
                Else
                    BlinkTimer.Enabled = False
                End If

                ' The display mirror gets the raw content and positions, not the composed cells
                ' with cursor and marker dots.
                Visual_Display.refresh(Me, Content, CursorPos, MarkerStart, MarkerLength)
            End Sub
            Public Sub SetCellImmediately(ByVal Index As Integer, ByVal dots As Byte)
                If (Index >= 0) And (Index < Content.Length) Then
                    Dim dta(0) As Byte
                    dta(0) = dots
                    brl.SetDots(dta, Index, True, False, "")
                End If
            End Sub
            ''' <summary>
            ''' Cells beyond the text are cleared; like SetCellImmediately, this bypasses the stored
            ''' content.
            ''' </summary>
            Public Sub SetLineImmediately(ByVal text As String)
                Dim dta(Me.brl.CellCount - 1) As Byte
                Dim dataindex As Integer

                For dataindex = 0 To Me.brl.CellCount - 1
                    If text.Length > dataindex Then
                        dta(dataindex) = Tables.char_to_dots(text(dataindex))
                    Else
                        dta(dataindex) = 0
                    End If
                Next
                Me.brl.SetDots(dta, 0, True, False, "")
            End Sub
            ''' <summary>
            ''' Each tick flips the phase and rebuilds the whole line, which also sets the timer
            ''' interval again.
            ''' </summary>
            Private Sub BlinkTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlinkTimer.Tick
                BlinkON = Not BlinkON
                refresh()
            End Sub
            ''' <summary>
            ''' The key handlers forward to keyHnd, which exists only for an external non-LCD
            ''' device, so the internal device's key events are ignored here.
            ''' </summary>
            Private Sub brl_OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnDisplayKeys
                If Me.keyHnd Is Nothing Then Exit Sub
                Me.keyHnd.OnDisplayKeys(Keys, TimeStamp)
            End Sub
            Private Sub brl_OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long) Handles brl.OnSensor
                If Me.keyHnd Is Nothing Then Exit Sub
                Me.keyHnd.OnSensor(Sensor, TimeStamp)
            End Sub
            Private Sub brl_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnBrailleKeys
                If Me.keyHnd Is Nothing Then Exit Sub
                Me.keyHnd.brl_OnBrailleKeys(Keys, TimeStamp)
            End Sub
            Private Sub brl_OnJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long) Handles brl.OnJoystick
                If Me.keyHnd Is Nothing Then Exit Sub
                Me.keyHnd.brl_OnJoystick(Direction, TimeStamp)
            End Sub
            Private Sub brl_OnKey(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnKey
                If Me.keyHnd Is Nothing Then Exit Sub
                Me.keyHnd.brl_OnKey(Keys, TimeStamp)
            End Sub
        End Class

        ''' <summary>
        ''' If both margins plus one cursor cell do not fit, the margins are shrunk in their
        ''' original ratio. Example with 40 cells, left 30, right 20: right becomes (39*20)\50 = 15
        ''' and left 40-1-15 = 24. With 4 cells, left 0, right 5: right becomes 3, left 0, then
        ''' right is capped at 4-3 = 1.
        ''' </summary>
        Public Sub GetMargins(ByRef LeftMargin As Integer, ByRef RightMargin As Integer)
            LeftMargin = BrailleSettings.LeftMargin
            RightMargin = BrailleSettings.RightMargin
            If LeftMargin + RightMargin + 1 > Me.CellCnt Then
                'generally, cursor may be placed at rightmost cell,
                ' then, Rightmargin is reduced to 1
                '
                RightMargin = ((Me.CellCnt - 1) * RightMargin) \ (LeftMargin + RightMargin)
                LeftMargin = Me.CellCnt - 1 - RightMargin
                If RightMargin > Me.CellCnt - 3 Then RightMargin = Me.CellCnt - 3

            End If
        End Sub
        ''' <summary>
        ''' Returns Nothing both when the wrapper has no clsMyBraille and when that holds no
        ''' ProntoLib device, as for an LCD driver.
        ''' </summary>
        Friend Function GetProntolibBrl() As ProntoLib.Braille
            If MyBrl Is Nothing Then Return Nothing
            Return MyBrl.brl
        End Function
    End Class

    ''' <summary>
    ''' Describes what one piece of content shows: plain text, cursor index, markers, and the last
    ''' navigation command that decides how GetDots scrolls. The window start is kept per device.
    ''' </summary>
    Public Class clsBrlOutIfc
        Public simple_text As String = ""
        Public brl_cursor As Integer
        Friend m As New clsMarkers
        Public cursor_visible As Boolean = False
        Public markers_visible As Boolean = True
        Public LastCmd As enLastCmd
        ''' <summary>
        ''' Two elements, indexed by clsBrlOutDev.BrlDevNum: 0 for the internal display, 1 for the
        ''' external one.
        ''' </summary>
        Public StartPos(1) As Integer

        Public Sub New()
            ResetStartPos()
        End Sub
        Public Sub ResetStartPos()
            StartPos(0) = 0
            StartPos(1) = 0
        End Sub
        Public Overridable Sub ResetCursor()
            brl_cursor = 0
            ResetStartPos()
        End Sub
        ''' <summary>
        ''' With text length 100, Read_Only, window start 80 and 40 cells, the cursor target 120 is
        ''' cut to 99 and LastCmd becomes End, and the result is False. The result is True only when
        ''' the full next window position was reachable.
        ''' </summary>
        Public Function JumpWindowRight(ByVal BrlDev As clsBrlOutDev, Optional ByVal Read_Only As Boolean = True) As Boolean
            'GoTo end of current window and set rightmost visible cell as cursor
            Dim t As Integer = simple_text.Length
            If Read_Only Then t -= 1
            brl_cursor = StartPos(BrlDev.BrlDevNum) + BrlDev.CellCnt
            If brl_cursor > t Then
                brl_cursor = t
                LastCmd = enLastCmd.End
            Else
                LastCmd = enLastCmd.WindowRight
            End If
            Return brl_cursor >= StartPos(BrlDev.BrlDevNum) + BrlDev.CellCnt
        End Function
        ''' <summary>
        ''' With window start 80 and 40 cells the cursor goes to 40, LastCmd becomes WindowLeft, and
        ''' the result is True. From start 20 the target -20 is cut to 0 with LastCmd Begin, still
        ''' True. From start 0 the result is False because nothing moved.
        ''' </summary>
        Public Function JumpWindowLeft(ByVal BrlDev As clsBrlOutDev) As Boolean
            'GoTo beginning of current window and set leftmost visible cell as cursor
            Dim t As Integer
            t = brl_cursor
            brl_cursor = StartPos(BrlDev.BrlDevNum) - BrlDev.CellCnt
            If brl_cursor <= 0 Then
                brl_cursor = 0
                LastCmd = enLastCmd.Begin
            Else
                LastCmd = enLastCmd.WindowLeft
            End If
            Return brl_cursor < StartPos(BrlDev.BrlDevNum)
        End Function
        ''' <summary>
        ''' Me cannot be passed ByRef, so a local copy supplies the variable that Braille.updateBrl
        ''' may assign.
        ''' </summary>
        Public Sub updateBrl(Optional ByVal IsBrailleMessage As Boolean = False)
            Dim here As clsBrlOutIfc

            here = Me
            Braille.updateBrl(here, IsBrailleMessage)
        End Sub
        Private Enum enJumpMode
            DontChange
            SameColumn
            LeftMargin
            RightMargin
            FirstCell
            LastCell
        End Enum
        Public Enum enLastCmd
            Input
            NavigateChar
            NavigateCommon
            WindowLeft
            WindowRight
            Begin
            [End]
            LineUp
            LineDown
        End Enum
        ''' <summary>
        ''' Picks the window start, returns the text from there as dots for the whole display, and
        ''' gives the markers relative to that window. This base version always reports an invisible
        ''' cursor and leaves NewCursorPos unchanged.
        ''' </summary>
        Public Overridable Function GetDots(ByVal BrlDev As clsBrlOutDev, _
                                            ByRef NewCursorPos As Integer, _
                                            ByRef NewCursorMode As clsBrlOutDev.enCursorMode, _
                                            ByRef MarkerStart As Integer, _
                                            ByRef MarkerLength As Integer) As Byte()
            Dim lm, start, rm, result_length, rightmost As Integer
            Dim t As String
            Dim work As String

            t = simple_text
            BrlDev.GetMargins(lm, rm)
            result_length = BrlDev.CellCnt - lm - rm
            'Does text fill whole line (till rightmost cell respecting optimal cursor distance?
            If cursor_visible Then
                ' A visible cursor may stand just past the last character, so the window may start
                ' at the text length. Otherwise the last character is the furthest start. Either
                ' way start never exceeds the length, so Substring cannot fail, even on empty
                ' text.
                rightmost = t.Length
            Else
                rightmost = t.Length - 1
            End If
            If rightmost < 0 Then rightmost = 0
            start = GetNewStartPos(BrlDev, _
                                   0, _
                                   rightmost, _
                                   brl_cursor, _
                                   LastCmd)
            work = t.Substring(start)
            NewCursorMode = clsBrlOutDev.enCursorMode.invisible
            If markers_visible Then
                ' Markers are shifted into window coordinates and cut at the left edge. With marks
                ' from 10 to 25 and start 15, MarkerStart -5 becomes 0 and the length shrinks from
                ' 15 to 10.
                MarkerStart = m.start - start 'adjust completly
                MarkerLength = m.behind - m.start
                If MarkerStart < 0 Then
                    MarkerLength += MarkerStart
                    MarkerStart = 0 'adjust
                End If
            Else
                MarkerStart = -1
                MarkerLength = 0
            End If
            'set info about current window
            StartPos(BrlDev.BrlDevNum) = start

            ' str2dots pads a short remainder with empty cells and cuts a long one at CellCnt.
            GetDots = Tables.str2dots(work, BrlDev.CellCnt)

        End Function
        ''' <summary>
        ''' Returns the new window start for one device. It first picks a jump mode from the last
        ''' command, the cursor's place in the current window and BrailleSettings.JumpingMode, then
        ''' derives the start from the cursor, and finally clamps it to the range StartPosMin to
        ''' StartPosMax.
        ''' </summary>
        Friend Function GetNewStartPos(ByVal BrlDev As clsBrlOutDev, _
                         ByVal StartPosMin As Integer, _
                         ByVal StartPosMax As Integer, _
                         ByVal cursor As Integer, _
                         ByVal LastCmd As clsBrlOutIfc.enLastCmd) As Integer
            Dim mostleft, mostright, cursor_pos_in_cells, CellDelta As Integer
            Dim startpos_delta As Integer = 0
            Dim jumpmode As enJumpMode
            Dim newstartpos As Integer
            Dim result_length As Integer
            Dim vis_cursor_pos As Integer

            ' The cursor's cell in the window that device showed last; negative when the cursor
            ' lies left of it.
            vis_cursor_pos = cursor - StartPos(BrlDev.BrlDevNum)
            BrlDev.GetMargins(mostleft, mostright)
            result_length = BrlDev.CellCnt - mostleft - mostright
            Select Case LastCmd
                Case enLastCmd.Input, enLastCmd.NavigateChar
                    'Window should be set such that cursor is placed at the rightmost position
                    'However, keep distance between cursor and right margin  >= BrailleSettings.RightMargin
                    '  otherwise, Window should be set such that cursor is placed at the leftmost position
                    'However, keep distance between cursor and left margin  >= BrailleSettings.LeftMargin
                    If vis_cursor_pos < mostleft Then
                        If BrailleSettings.JumpingMode Then
                            'window such that cursor is placed at the rightmost position
                            jumpmode = enJumpMode.RightMargin
                            startpos_delta = vis_cursor_pos - mostleft + 1
                        Else
                            'window such that cursor is placed at the leftmost position
                            jumpmode = enJumpMode.LeftMargin
                        End If
                    ElseIf vis_cursor_pos >= BrlDev.CellCnt - mostright Then
                        If BrailleSettings.JumpingMode Then
                            'window such that cursor is placed at the leftmost position
                            jumpmode = enJumpMode.LeftMargin
                            startpos_delta = vis_cursor_pos - (BrlDev.CellCnt - mostright)
                        Else
                            'window such that cursor is placed at the rightmost position
                            jumpmode = enJumpMode.RightMargin
                        End If
                    Else
                        'no window change necessary
                        jumpmode = enJumpMode.DontChange
                    End If
                ' Same idea as above, but the left margin is ignored: the window moves only when
                ' the cursor leaves it completely on the left.
                Case enLastCmd.NavigateCommon
                    If vis_cursor_pos < 0 Then
                        'brl_cursor is at left of window (vis_cursor_pos < 0)
                        If BrailleSettings.JumpingMode Then
                            'window such that cursor is placed at the last cell
                            jumpmode = enJumpMode.LastCell
                            startpos_delta = vis_cursor_pos + 1
                        Else
                            'window such that cursor is placed at the leftmost position
                            jumpmode = enJumpMode.FirstCell
                        End If
                    ElseIf vis_cursor_pos >= BrlDev.CellCnt - mostright Then
                        If BrailleSettings.JumpingMode Then
                            'window such that cursor is placed at the leftmost position
                            jumpmode = enJumpMode.FirstCell
                            startpos_delta = vis_cursor_pos - (BrlDev.CellCnt - mostright)
                        Else
                            'window such that cursor is placed at the rightmost position
                            jumpmode = enJumpMode.RightMargin
                        End If
                    Else
                        'no window change necessary
                        jumpmode = enJumpMode.DontChange
                    End If
                ' The window is placed at StartColumnForLineJumps, and only moved if the cursor
                ' would fall outside it.
                Case enLastCmd.LineUp, _
                     enLastCmd.LineDown
                    'jump to the same column in previous line
                    'Set window such that brl_cursor will be placed at the same column as in NextLine
                    'window and brl_cursor position has to match:
                    'brl_cursor - StartPos(bd) = cursor_pos_in_cells <= BrlDev.CellCnt - mostleft - mostright
                    jumpmode = enJumpMode.SameColumn
                Case enLastCmd.WindowLeft
                    'beginning of current window [leftmost visible cell at left margin] is cursor
                    jumpmode = enJumpMode.FirstCell
                Case enLastCmd.WindowRight
                    ' end of current window [rightmost visible cell at right margin] is cursor
                    jumpmode = enJumpMode.FirstCell
                Case enLastCmd.Begin
                    'first character [leftmost cell] in text is cursor
                    jumpmode = enJumpMode.FirstCell
                ' The window stays while the cursor is still on it; otherwise it is placed so that
                ' the cursor sits just before the right margin.
                Case enLastCmd.End
                    'last character [rightmost cell in text] is cursor
                    If vis_cursor_pos < BrlDev.CellCnt Then
                        jumpmode = enJumpMode.DontChange
                    Else
                        jumpmode = enJumpMode.RightMargin
                    End If
            End Select
            'calculate StartPosDelta which changes opposite to result (StartPos)
            Select Case jumpmode
                ' The start index is taken from this device's StartPos, so the internal and
                ' external windows scroll independently.
                Case enJumpMode.DontChange
                    newstartpos = StartPos(BrlDev.BrlDevNum)
                Case enJumpMode.FirstCell
                    ' A delta of a whole display or more is dropped, so a far jump puts the cursor
                    ' in the first cell. With 40 cells, right margin 5 and cursor 37 from start 0,
                    ' delta 2 gives start 35; cursor 200 gives delta 165, reset to 0, so the start
                    ' is 200.
                    If startpos_delta >= BrlDev.CellCnt Then startpos_delta = 0
                    newstartpos = cursor - startpos_delta

                Case enJumpMode.LastCell
                    'cursor should be placed at rightmost cell (last cell means, last cell of preceded window)

                    If startpos_delta <= -BrlDev.CellCnt Then startpos_delta = 0
                    ' Places the cursor toward the right end of the window before it. With 40
                    ' cells, start 100 and cursor 90, delta is -9 and the start becomes 90-40+1+9
                    ' = 60.
                    newstartpos = cursor - BrlDev.CellCnt + 1 - startpos_delta

                Case enJumpMode.LeftMargin
                    ' Here the limit is the width between the margins, not the whole display.
                    If startpos_delta >= result_length Then startpos_delta = 0
                    newstartpos = cursor - mostleft - startpos_delta
                Case enJumpMode.RightMargin
                    If startpos_delta <= -result_length Then startpos_delta = 0
                    ' With delta 0 the cursor ends one cell before the right margin, for example
                    ' at cell 34 of 40 with a margin of 5.
                    newstartpos = cursor - BrlDev.CellCnt + mostright + 1 - startpos_delta
                Case enJumpMode.SameColumn
                    ' With column 40, cursor 95 and 40 cells, start 40 would put the cursor at
                    ' cell 55, so the start becomes 95-40+1 = 56 and the cursor lands in the last
                    ' cell.
                    newstartpos = StartPosMin + BrlDev.StartColumnForLineJumps
                    vis_cursor_pos = cursor - newstartpos
                    If vis_cursor_pos < 0 Then
                        newstartpos = cursor - BrlDev.CellCnt + 1
                    ElseIf vis_cursor_pos >= BrlDev.CellCnt Then 'not possible
                        newstartpos = cursor - BrlDev.CellCnt + 1
                    End If
            End Select

            ' The clamp is applied last, so every mode stays between StartPosMin and the rightmost
            ' start the caller allows.
            If newstartpos < StartPosMin Then newstartpos = StartPosMin
            If newstartpos > StartPosMax Then newstartpos = StartPosMax

            GetNewStartPos = newstartpos
        End Function
    End Class ' clsBrlOutIfc

    Public Class Tables
        'Braille translation tables are loaded from files by init.
        ' init reloads only if a table name differs from the current one,
        ' unless the reload is forced.
        ' If no B2U table can be loaded, it is calculated from the U2B table.

        Private Shared currentTableU2B As String
        Private Shared currentTableB2U As String
        ''' <summary>
        ''' Indexed by a character's code point, 0 to 65535, and holding its dot bits, with bit 0
        ''' for dot 1 up to bit 7 for dot 8.
        ''' </summary>
        Private Shared TheTranslationTable(65536) As Byte

        ''' <summary>
        ''' Maps a dot byte to a character. Loading a file replaces the whole array, so its length
        ''' is then the number of characters read.
        ''' </summary>
        Private Shared b2u(256) As Char
        ''' <summary>
        ''' Returns False only when the file is missing, after logging it. The format is chosen by
        ''' file size: 256 bytes read with the default encoding, 512 or 514 bytes as UTF-16, where
        ''' 514 includes a byte-order mark; any other size is read as hexadecimal code points.
        ''' </summary>
        Friend Shared Function LoadB2UTableFile(ByVal FN As String) As Boolean
            Dim FileName As String
            Dim sr As StreamReader
            Dim cont As String
            Dim number As Integer
            Dim result As Boolean = False

            FileName = String.Concat(Strings.Pathes.Braille, "\", FN)
            If System.IO.File.Exists(FileName) = False Then
                Globals.err_file.write(String.Concat("file '", FileName, "' not found!"), True)
                Return result
            End If
            Dim fi As New System.IO.FileInfo(FileName)
            Select Case fi.Length
                Case 256 'ASCII-file
                    sr = New StreamReader(FileName, System.Text.Encoding.Default)
                    cont = sr.ReadToEnd
                    sr.Close()
                    b2u = cont.ToCharArray
                    result = True
                Case 512 'UNICODE
                    sr = New StreamReader(FileName, System.Text.Encoding.Unicode)
                    cont = sr.ReadToEnd
                    sr.Close()
                    b2u = cont.ToCharArray
                    result = True
                Case 514 'UNICODE with Header
                    sr = New StreamReader(FileName, System.Text.Encoding.Unicode)
                    cont = sr.ReadToEnd
                    sr.Close()
                    b2u = cont.ToCharArray
                    result = True
                Case Else
                    ' Tokens are split on spaces, CR and LF; empty tokens from repeated separators
                    ' are skipped, and only the first 256 are used.
                    Dim Separators() As Char = " " + vbCr + vbLf
                    Dim strs As String() = Nothing
                    sr = New StreamReader(FileName, System.Text.Encoding.Default)
                    cont = sr.ReadToEnd
                    sr.Close()
                    strs = cont.Split(Separators)
                    Dim trs As String  'of strs
                    number = 0
                    For Each trs In strs
                        If trs.Length > 0 Then
                            ' A token that is not hexadecimal makes CInt throw, and the exception
                            ' leaves this method and init.
                            Dim h As Integer = CInt("&H" & trs)
                            b2u(number) = ChrW(h)
                            number = number + 1
                            If number > 255 Then Exit For
                        End If
                    Next trs
                    ' A shorter list is filled up with spaces, so all 256 dot patterns map to some
                    ' character.
                    While number <= 255
                        b2u(number) = " "
                        number = number + 1
                    End While
                    result = True
            End Select
            Return result
        End Function
        ''' <summary>
        ''' Only the U2B table is required. An empty or missing B2U name is accepted because init
        ''' can derive that table from the U2B table.
        ''' </summary>
        Public Shared Function ValidateTableFiles(ByVal U2B As String, ByVal B2U As String) As Boolean
            Dim fileName As String
            If U2B Is Nothing OrElse U2B = "" Then
                Return False
            End If
            fileName = Strings.Pathes.Braille & "\" & U2B
            If System.IO.File.Exists(fileName) = False Then
                Return False
            End If
            If B2U Is Nothing Then
                Return True
            End If
            If B2U = "" Then
                Return True
            End If
            fileName = Strings.Pathes.Braille & "\" & B2U
            If System.IO.File.Exists(fileName) = False Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Reads up to 65536 bytes, one per code point. The file must exist, since File.OpenRead
        ''' throws otherwise.
        ''' </summary>
        Friend Shared Function LoadU2BTableFile(ByVal FN As String) As Boolean
            Dim FileName As String
            Dim x As Integer
            Dim fs As System.IO.FileStream

            FileName = String.Concat(Strings.Pathes.Braille, "\", FN)
            fs = System.IO.File.OpenRead(FileName)
            fs.Read(TheTranslationTable, 0, 65536)
            ' Code points 10240 to 10495 (U+2800 to U+28FF) are the Unicode braille patterns,
            ' whose low byte equals their dot bits. They are mapped to themselves whatever the
            ' file contains, so braille characters in the text pass through unchanged.
            x = 10240
            Do While x <= (10240 + 255)
                TheTranslationTable(x) = CByte(x And 255)
                x = x + 1
            Loop
            fs.Close()
        End Function

        ''' <summary>
        ''' For each of the 256 dot patterns it picks the lowest code point whose U2B entry equals
        ''' it, or a space if none does; that is up to 256 scans of 65536 entries. The result is
        ''' written to "calculated.b2u" in the working folder, and write errors are ignored.
        ''' </summary>
        Friend Shared Sub CalculateB2UTable()
            Dim sw As StreamWriter
            Dim dots As Integer = 0

            Do
                b2u(dots) = " "
                Dim cd As Integer = 0
                Do
                    If TheTranslationTable(cd) = dots Then
                        b2u(dots) = Convert.ToChar(cd)
                        Exit Do
                    End If
                    cd += 1
                Loop Until cd > 65535

                dots += 1
            Loop Until dots > 255

            Try
                sw = New StreamWriter("calculated.b2u", False, System.Text.Encoding.Unicode)
                dots = 0
                Do
                    sw.Write(b2u(dots))
                    dots += 1
                Loop Until dots > 255
                sw.Close()
            Catch ex As Exception
            End Try
            sw = Nothing

        End Sub
        Friend Sub New()
        End Sub
        ''' <summary>
        ''' Skips the reload only when forceReload is False and both names equal the loaded ones.
        ''' The U2B table is loaded first because CalculateB2UTable derives from it.
        ''' </summary>
        Friend Shared Sub init(ByVal TableU2B As String, ByVal TableB2U As String, ByVal forceReload As Boolean)
            If forceReload = False AndAlso TableU2B = currentTableU2B AndAlso TableB2U = currentTableB2U Then
                Exit Sub
            End If

            LoadU2BTableFile(TableU2B)
            currentTableU2B = TableU2B
            If Not LoadB2UTableFile(TableB2U) Then
                CalculateB2UTable()
                ' Storing Nothing as the current B2U name makes the next non-forced init with a
                ' non-empty B2U name load again instead of skipping.
                currentTableB2U = Nothing
            Else
                currentTableB2U = TableB2U
            End If
        End Sub
        ''' <summary>
        ''' For a character whose table entry is 11 (bits 1, 2 and 8) the result is "1 2 4 ", with a
        ''' trailing space; a character without dots gives an empty string.
        ''' </summary>
        Friend Shared Function char_to_dotstring(ByVal c As Char) As String
            'returns the dot combination of
            'a character c as a string.
            Dim bitmask As Byte
            Dim dots As Byte
            Dim x As Integer
            Dim result As String = ""

            dots = TheTranslationTable(AscW(c))
            bitmask = 1
            x = 1
            Do
                If (dots And bitmask) Then
                    result = result & x.ToString & " "
                End If
                ' The mask is not doubled after dot 8, because 128+128 would overflow a Byte.
                If x < 8 Then bitmask = bitmask + bitmask
                x = x + 1
            Loop While x <= 8
            char_to_dotstring = result
        End Function
        Friend Shared Function dots_to_dotstring(ByVal dots As Byte) As String
            Dim x As Integer
            Dim result As String = ""
            Dim bitmask As Byte

            bitmask = 1
            x = 1
            Do
                If (dots And bitmask) Then result = result & x.ToString & " "
                If x < 8 Then bitmask = bitmask + bitmask
                x = x + 1
            Loop While x <= 8
            dots_to_dotstring = result
        End Function


        ''' <summary>
        ''' Goes through the B2U table, so the result depends on how that table maps the pattern.
        ''' </summary>
        Friend Shared Function dotstring_to_char(ByVal dotstring As String) As Char
            dotstring_to_char = dots_to_char(dotstring_to_dots(dotstring))
        End Function

        ''' <summary>
        ''' Each digit 1 to 8 found anywhere in the string sets one bit, so order, repeats and other
        ''' characters do not matter; "5 1" and "15" both give 17.
        ''' </summary>
        Friend Shared Function dotstring_to_dots(ByVal dotstring As String) As Byte
            'convert a combination of dots from dotstring
            'to dots (binary representation)
            Dim Result As Byte = 0
            If dotstring.IndexOf("1"c) >= 0 Then Result = Result Or 1
            If dotstring.IndexOf("2"c) >= 0 Then Result = Result Or 2
            If dotstring.IndexOf("3"c) >= 0 Then Result = Result Or 4
            If dotstring.IndexOf("4"c) >= 0 Then Result = Result Or 8
            If dotstring.IndexOf("5"c) >= 0 Then Result = Result Or 16
            If dotstring.IndexOf("6"c) >= 0 Then Result = Result Or 32
            If dotstring.IndexOf("7"c) >= 0 Then Result = Result Or 64
            If dotstring.IndexOf("8"c) >= 0 Then Result = Result Or 128
            Return Result
        End Function

        ''' <summary>
        ''' Uses the B2U table, which is either loaded from a file or calculated by init.
        ''' </summary>
        Public Shared Function dots_to_char(ByVal dots As Byte) As Char
            Dim result As Char = b2u(dots)
            Return result
        End Function
        ''' <summary>
        ''' Adds dots to a character by translating it to dots, combining them with Or and
        ''' translating back. With c at dots 1 (byte 1) and dots 4 (byte 8), the result is the B2U
        ''' character for byte 9.
        ''' </summary>
        Friend Shared Function dots_add(ByVal c As Char, ByVal dots As Byte) As Char
            Dim xdots As Byte
            xdots = char_to_dots(c)
            xdots = xdots Or dots
            c = dots_to_char(xdots)
            Return c
        End Function
        Public Shared Function char_to_dots(ByVal c As Char) As Byte
            Dim result As Byte
            result = TheTranslationTable(AscW(c))
            Return result
        End Function

        ''' <summary>
        ''' Keeps the U2B byte when it translates back to c. Otherwise it takes the first byte whose
        ''' B2U entry is c, and falls back to the U2B byte if none is.
        ''' </summary>
        Public Shared Function char_to_dots_using_B2U(ByVal c As Char) As Byte
            'returns the byte representing dots for the Char c
            'This is the best-fitting representation, which was
            'given in combination with b2u. It consists of single
            'dots. e.g. a-dot4  out of e.g. a-dot4+privat-dot7 and privat-dot 7
            '  exists privat-dot7, so it is perfect to choose that one.
            '  but to speak a-dot4+privat-dot7, a privat-driver is required!
            'therefore char_to_dots_using_B2U returns a-dot4!

            Dim d As Integer
            Dim Result As Byte

            Result = TheTranslationTable(AscW(c))
            If b2u(Result) = c Then
                Return Result
            End If
            For d = 0 To 255
                If b2u(d) = c Then
                    Return Convert.ToByte(d)
                End If
            Next d
            Return Result
        End Function
        ''' <summary>
        ''' Cuts the text at length or pads it with empty cells to length; a length of 0 gives an
        ''' empty array.
        ''' </summary>
        Friend Shared Function str2dots(ByVal s As String, ByVal length As Integer) As Byte()
            'convert a String to dots
            'of a defined length
            Dim result(length - 1) As Byte
            Dim x As Integer = 0
            For x = 0 To length - 1
                If x >= s.Length Then
                    result(x) = 0
                Else
                    result(x) = TheTranslationTable(AscW(s(x)))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Loads the given tables if they differ from the current ones, then replaces each
        ''' non-whitespace character by the Unicode braille pattern 10240 plus its dots, so dots 1
        ''' (byte 1) become U+2801. Whitespace is kept as is, and six-dot mode masks dots 7 and 8
        ''' first.
        ''' </summary>
        Public Shared Function UnicodeStringToBrailleUnicodeString(ByVal PrintText As String, ByVal TableU2B As String, ByVal TableB2U As String, ByVal SixDotsOnly As Boolean) As String
            init(TableU2B, TableB2U, False)
            Dim result(), here As Char
            Dim i As Integer
            Dim d As Byte

            If SixDotsOnly Then
                d = 63
            Else
                d = 255
            End If
            ReDim result(PrintText.Length - 1)

            For i = 0 To PrintText.Length - 1
                here = PrintText(i)
                If Char.IsWhiteSpace(here) Then
                    result(i) = here
                Else
                    result(i) = ChrW(10240 + (TheTranslationTable(AscW(here)) And d))
                End If
            Next i
            Return New String(result)
        End Function
    End Class

    Friend Class BrailleSettings
        'This class holds all preferences
        Public Shared LeftMargin As Integer = 0
        Public Shared RightMargin As Integer = 0
        Public Shared JumpingMode As Boolean = True
        Public Shared SixDotsOnly As Boolean = False
        Public Shared WholeWordsOnMessages As Boolean = False
        Public Shared MasterswitchComputerbraille As Boolean = False
        Public Shared BrailleTableU2B As String = Pronto.Config.BrailleTableU2B
        Public Shared BrailleTableB2U As String = Pronto.Config.BrailleTableB2U

        ''' <summary>
        ''' 128 is dot 8 for a read cursor; 192 below is dots 7 and 8, by the bit order of
        ''' dotstring_to_dots.
        ''' </summary>
        Public Shared ReadCursor_Dots As Integer = 128
        Public Shared ReadCursor_Inverted As Boolean = False
        Public Shared ReadCursor_Blinking As Boolean = True
        Public Shared ReadCursor_Interval As Integer = 1000

        Public Shared EditCursor_Dots As Integer = 192
        Public Shared EditCursor_Inverted As Boolean = False
        Public Shared EditCursor_Blinking As Boolean = False
        Public Shared EditCursor_Interval As Integer = 1000

        Public Shared Grade2Cursor_Dots As Integer = 192
        Public Shared Grade2Cursor_Inverted As Boolean = False
        Public Shared Grade2Cursor_Blinking As Boolean = True
        Public Shared Grade2Cursor_Interval As Integer = 500

        Public Shared Function TableU2B() As String
            Return BrailleTableU2B
        End Function
        Public Shared Function TableB2U() As String
            Return BrailleTableB2U
        End Function
    End Class

    ''' <summary>
    ''' Shows a waiting message on the internal display from a background thread while other work
    ''' runs. Only one thread runs at a time: a further start only replaces the message, unless a
    ''' startup message is showing, which also keeps stop(False) from ending it.
    ''' </summary>
    Public Class Busy
        Private Shared thr As Threading.Thread
        Friend Shared patterns() As Byte = New Byte() {27, 228}
        Private Shared pattern_index As Integer = 0
        Private Shared flag_stop As Boolean = False
        Private Shared flag_IsStartup As Boolean = False
        Private Shared message As String = ""

        Private Shared percent_msg As String = ""
        Private Shared percent_time As Long = 0
        Private Shared percent_value As Long = -1
        ''' <summary>
        ''' Half a second in Stopwatch ticks, the shortest time between two percent updates.
        ''' </summary>
        Private Shared time_inc As Long = Diagnostics.Stopwatch.Frequency \ 2

        ''' <summary>
        ''' Does nothing while StandardDialogs.StatusBox is not free; otherwise starts a non-startup
        ''' message.
        ''' </summary>
        Public Shared Sub start(ByVal msg As String)
            If StandardDialogs.StatusBox.IsFree = False Then
                Exit Sub
            End If
            start(msg, False)
        End Sub
        Friend Shared Sub start(ByVal msg As String, ByVal IsStartUp As Boolean)
            '  start displaying some stuff (while content-grabbing)
            If IsBlocked Then Exit Sub

            ' A running startup message keeps its text; any other running message is replaced
            ' without restarting the thread.
            If running Then
                If flag_IsStartup = False Then
                    message = msg
                End If
                Exit Sub
            End If
            pattern_index = 0
            flag_stop = False
            flag_IsStartup = IsStartUp
            message = msg

            ' The thread gets the highest priority, and the zero sleep yields the time slice so it
            ' can start promptly.
            thr = New Threading.Thread(AddressOf MyThreadStart)
            thr.Name = "BrlBusy"
            thr.Priority = Threading.ThreadPriority.Highest
            thr.Start()
            Threading.Thread.Sleep(0)
        End Sub
        Public Shared Sub [stop]()
            [stop](False)
        End Sub
        ''' <summary>
        ''' stop(False) leaves a startup message running; stop(True) ends any message. Join waits
        ''' for the thread to end, which takes at most about 20 ms, then GotInfo is called on
        ''' FormReader.ActiveForm with any exception ignored. When nothing runs, stop(True) still
        ''' clears the startup flag.
        ''' </summary>
        Friend Shared Sub [stop](ByVal IsStartUp As Boolean)
            If running Then
                If flag_IsStartup = False OrElse IsStartUp = True Then
                    flag_stop = True
                    flag_IsStartup = False
                    thr.Join()
                    thr = Nothing
                    flag_stop = False
                    Try
                        If FormReader.ActiveForm Is Nothing = False Then
                            FormReader.ActiveForm.GotInfo()
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Else
                If IsStartUp Then Busy.flag_IsStartup = False
            End If

        End Sub
        ''' <summary>
        ''' "_PERCENT_" in msg is replaced by the value, so "_PERCENT_% done" with 40 shows "40%
        ''' done"; the next update is allowed half a second later.
        ''' </summary>
        Public Shared Sub startPercent(ByVal msg As String, ByVal value As Integer)
            'ignore percent message
            If IsBlocked Then Exit Sub
            'start a busy-message with percentage form 0 to 100
            percent_msg = msg
            percent_value = value
            start(percent_msg.Replace("_PERCENT_", value.ToString))

            Diagnostics.Stopwatch.StartNew()
            percent_time = Diagnostics.Stopwatch.GetTimestamp + time_inc
        End Sub
        ''' <summary>
        ''' A changed value updates the text only when half a second has passed since the last
        ''' update, so fast progress does not flood the display; values arriving sooner are dropped.
        ''' </summary>
        Public Shared Sub updatePercent(ByVal value As Integer)
            'updates busy-message (specify a msg with startPercent before!)
            If IsBlocked Then Exit Sub
            If value <> percent_value Then
                If Diagnostics.Stopwatch.GetTimestamp >= percent_time Then
                    message = percent_msg.Replace("_PERCENT_", value.ToString)
                    percent_value = value
                    percent_time = Diagnostics.Stopwatch.GetTimestamp + time_inc
                End If
            End If
        End Sub
        ''' <summary>
        ''' True from start until stop has joined the thread and cleared thr.
        ''' </summary>
        Public Shared ReadOnly Property running() As Boolean
            Get
                Return thr Is Nothing = False
            End Get
        End Property
        ''' <summary>
        ''' The first message appears only about 500 ms after start, so work that stops sooner shows
        ''' nothing. The thread checks flag_stop every 20 ms, and each cycle writes the current
        ''' message with the next pattern in cell 0.
        ''' </summary>
        Private Shared Sub MyThreadStart()
            Do While Not flag_stop
                Dim t As Integer = Environment.TickCount + 500
                Do
                    Threading.Thread.Sleep(20)
                    If flag_stop Then Exit Do
                Loop While Environment.TickCount < t
                If flag_stop Then Exit Do

                BrlDev_intern.SetBusyMessage(message, patterns(pattern_index))

                pattern_index += 1
                If pattern_index >= patterns.Length Then pattern_index = 0
            Loop
        End Sub
    End Class

End Class
