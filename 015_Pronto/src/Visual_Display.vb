''' <summary>
''' Mirrors braille display content on a character LCD attached to a serial port. init creates a
''' SerialLCD only when the settings checkbox is ticked and the port opens; refresh needs that
''' instance, checked through Status, before it sends anything. refresh converts braille cell bytes
''' to characters with Braille.Tables.dots_to_char, pads or cuts them to the display width, and
''' skips output when nothing changed. Otherwise it raises NewData and passes the text, cursor and
''' marker to SerialLCD.OutputText. Inside, LCDconv turns characters into LCD bytes, using an XML
''' file for character remaps and for custom 5×8 glyphs spread over eight slots that are reused by
''' age.
''' </summary>
Public Class Visual_Display
    Public Delegate Sub NewDataEventHandler(ByVal Text As String, ByVal Cursor As Integer, ByVal SelectionStart As Integer, ByVal SelectionLength As Integer)
    Public Shared Event NewData As NewDataEventHandler
    ''' <summary>
    ''' Character count SerialLCD is created with; refresh also caps the braille width at this
    ''' value.
    ''' </summary>
    Private Shared LCDWidth As Integer = 40
    ''' <summary>
    ''' Cell count the braille device must report for refresh to draw; init_BrlDriver overwrites it.
    ''' </summary>
    Private Shared BrlWidth As Integer = 18

    Private Class SerialLCD
        Private port As ProntoLib2.SerialPort
        Private conv As LCDconv
        Private width As Integer
        Private disposed As Boolean = False

        ''' <summary>
        ''' A handle of -1 is treated as a port that did not open.
        ''' </summary>
        Public Function available() As Boolean
            Return Not port Is Nothing AndAlso Not port.Handle.ToInt32 = -1
        End Function

        ''' <summary>
        ''' Tries twice to open port 1 at 9600 baud, 8 data bits, one stop bit, no parity, pausing
        ''' 100 ms before each attempt. Exceptions are swallowed, so only the handle decides
        ''' success. On failure the object stays unavailable, and init disposes it.
        ''' </summary>
        Public Sub New(ByVal DispWidth As Integer, ByVal Language As String)
            conv = New LCDconv("SerialLCD.xml")
            width = DispWidth
            port = New ProntoLib2.SerialPort
            Try
                Threading.Thread.Sleep(100)
                port.Open(1, ProntoLib2.SerialPort.BaudRates.CBR_9600, 8, ProntoLib2.SerialPort.StopBits.ONESTOPBIT, ProntoLib2.SerialPort.Parities.NOPARITY, 0, 512, 1024, "COM")
            Catch ex As Exception
            End Try

            If port.Handle.ToInt32 = -1 Then
                Threading.Thread.Sleep(100)
                Try
                    port.Open(1, ProntoLib2.SerialPort.BaudRates.CBR_9600, 8, ProntoLib2.SerialPort.StopBits.ONESTOPBIT, ProntoLib2.SerialPort.Parities.NOPARITY, 0, 512, 1024, "COM")
                Catch ex As Exception
                End Try
            End If
            If port.Handle.ToInt32 = -1 Then
                Return
            End If
            ' Three fixed command sequences are sent once after a successful open.
            Dim data() As Byte
            data = {&H1B, &H4D, 1}
            port.SendBytes(data)
            data = {&H1B, &H43, 1}
            port.SendBytes(data)
            data = {&H1B, &H55, 0}
            port.SendBytes(data)
        End Sub

        Public Sub OutputText(ByVal Text As String, ByVal Cursor As Integer, ByVal SelectionStart As Integer, ByVal SelectionLength As Integer)
            If Not Me.available Then Return

            LCD_clear()

            Dim Data() As Byte
            Dim pos As Integer
            Dim NewPos As List(Of Byte) = Nothing
            Dim NewChars As List(Of Byte()) = Nothing
            ' GetBytes allocates NewPos and NewChars itself; the two lists stay parallel, one slot
            ' index per glyph bitmap.
            Data = conv.GetBytes(Microsoft.VisualBasic.Left(Text, width), NewPos, NewChars)
            For pos = 0 To NewPos.Count - 1
                LCD_SetSpecialChar(NewPos(pos), NewChars(pos))
            Next
            port.SendBytes(Data)
            If SelectionLength > 0 And SelectionStart >= 0 And SelectionStart < width Then
                If (SelectionStart + SelectionLength) > width Then
                    SelectionLength = width - SelectionStart
                End If
                LCD_SetCursorPos(SelectionStart, 2)
                Dim SelData() As Byte
                ReDim SelData(SelectionLength - 1)
                For pos = 0 To SelectionLength - 1
                    SelData(pos) = sel_code
                Next pos
                port.SendBytes(SelData)
            End If
            If Cursor >= 0 Then
                LCD_SetCursorPos(Cursor, 1)
                LCD_SetCursorShape(2)
            Else
                LCD_SetCursorShape(0)
            End If
        End Sub

        ''' <summary>
        ''' The disposed flag makes repeated calls do nothing beyond suppressing finalization.
        ''' </summary>
        Public Sub Dispose()
            If Not disposed Then
                disposed = True
                LCD_clear()
                port.Close()
            End If
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub LCD_clear()
            Dim Data As Byte() = {&HC}
            port.SendBytes(Data)
        End Sub

        ''' <summary>
        ''' Only shapes 1 to 3 change the last byte; e.g. shape 2 gives 48+2=50, while 0 or any
        ''' value out of range sends 48.
        ''' </summary>
        Private Sub LCD_SetCursorShape(ByVal shape As Integer)
            Dim Data As Byte() = {27, 67, 48}
            If shape > 0 And shape <= 3 Then
                Data(2) += Convert.ToByte(shape)
            End If
            port.SendBytes(Data)
        End Sub

        Private Sub LCD_SetCursorPos(ByVal pos As Integer, ByVal line As Integer)
            Dim Data As Byte() = {27, 79, 1, 1}
            If pos >= 0 And pos < width Then
                Data(2) = Convert.ToByte(pos + 1)
            End If
            If line = 2 Then
                Data(3) = 2
            End If
            port.SendBytes(Data)
        End Sub

        ''' <summary>
        ''' Sends 11 bytes: two command bytes, the slot index, then eight glyph rows. graphic needs
        ''' at least eight bytes, which ReadMatrix always returns.
        ''' </summary>
        Private Sub LCD_SetSpecialChar(ByVal index As Byte, ByVal graphic() As Byte)
            Dim Data(10) As Byte
            Data(0) = &H1B
            Data(1) = &H5A
            Data(2) = 0
            Data(3) = 0
            Data(4) = 0
            Data(5) = 0
            Data(6) = 0
            Data(7) = 0
            Data(8) = 0
            Data(9) = 0
            Data(10) = 0
            Data(2) = index
            Array.Copy(graphic, 0, Data, 3, 8)
            port.SendBytes(Data)
        End Sub


    End Class

    Private Class LCDconv
        Private mapping As New Dictionary(Of Char, Char)
        Private table As New Dictionary(Of Char, Byte())

        ''' <summary>
        ''' LCDsc records which character each of the eight custom slots holds. LCDscnu counts
        ''' GetBytes calls since each slot was last used, capped at 1000. Every slot starts as a
        ''' space with age 1, so the first glyphs fill slots 0, 1, 2 and so on in order.
        ''' </summary>
        Private LCDsc(7) As Char
        Private LCDscnu(7) As Int32

        Public Sub New(ByVal xmlfile As String)
            For i As Integer = 0 To 7
                LCDsc(i) = " "c
                LCDscnu(i) = 1
            Next i
            ReadXML(xmlfile)
        End Sub

        ''' <summary>
        ''' A file that is missing or fails to load leaves both dictionaries empty, so GetBytes
        ''' passes characters up to &amp;HFF straight through. Only children of the first LCD
        ''' element are read. A UDG with mapto becomes a remap, and one without becomes a glyph. For
        ''' a duplicate unicode key, Add throws and the exception is swallowed, so the first entry
        ''' wins.
        ''' </summary>
        Private Sub ReadXML(ByVal xmlfile As String)
            table.Clear()
            Dim doc As New Xml.XmlDocument
            Dim path As String = Strings.Pathes.Local
            Dim unicode, mapto As Integer
            Dim node As Xml.XmlNode
            Try
                doc.Load(path & "\" & xmlfile)
            Catch ex As Exception
                Return
            End Try
            Dim nodelist As Xml.XmlNodeList = doc.GetElementsByTagName("LCD")
            If nodelist.Count < 1 Then Exit Sub
            For Each node In nodelist(0).ChildNodes
                Select Case UCase(node.Name)
                    Case "UDG"
                        If node.Attributes("unicode") Is Nothing Then Continue For
                        unicode = node.Attributes("unicode").Value
                        If Not node.Attributes("mapto") Is Nothing Then
                            ' Is Mapping
                            Try
                                mapto = node.Attributes("mapto").Value
                                mapping.Add(ChrW(unicode), ChrW(mapto))
                            Catch ex As Exception
                            End Try
                        Else
                            ' Is UDG
                            Try
                                table.Add(ChrW(unicode), ReadMatrix(node))
                            Catch ex As Exception
                            End Try
                        End If
                End Select
            Next node
        End Sub

        ''' <summary>
        ''' Builds eight rows from SCAN children; rows not given stay 0, and line numbers outside 0
        ''' to 7 are ignored. A SCAN without a line attribute throws, and the Try in ReadXML then
        ''' drops the whole glyph.
        ''' </summary>
        Private Function ReadMatrix(ByVal Node As Xml.XmlNode) As Byte()
            Dim SubNode As Xml.XmlNode
            Dim Res(7) As Byte
            Dim line As Integer
            For Each SubNode In Node.ChildNodes
                If UCase(SubNode.Name) = "SCAN" Then
                    line = SubNode.Attributes("line").Value
                    If line >= 0 And line <= 7 Then
                        Res(line) = ScanToVal(SubNode.InnerText)
                    End If
                End If
            Next
            Return Res
        End Function

        ''' <summary>
        ''' The first of five characters is the highest bit, and any non-space sets its bit.
        ''' Example: "X  X " gives 16+2=18. Any other length gives a blank row.
        ''' </summary>
        Private Function ScanToVal(ByVal Text As String) As Byte
            Dim res As Byte = 0
            Dim i As Integer
            If Text.Length <> 5 Then
                Return 0
            End If
            For i = 1 To 5
                If Microsoft.VisualBasic.Mid(Text, i, 1) <> " " Then
                    res = res Or CByte(1 << (5 - i))
                End If
            Next i
            Return res
        End Function

        ''' <summary>
        ''' Returns one byte per character. Ages are stepped first. A glyph character reuses the
        ''' slot already holding it, or otherwise claims the oldest slot and adds it to NewPos and
        ''' NewChar for upload. The slot number itself is the byte written to the display.
        ''' </summary>
        Friend Function GetBytes(ByVal txt As String, ByRef NewPos As List(Of Byte), ByRef NewChar As List(Of Byte())) As Byte()
            Dim res(txt.Length - 1) As Byte
            Dim i As Integer
            NewPos = New List(Of Byte)
            NewChar = New List(Of Byte())
            Dim c As Char
            Dim blFound As Boolean
            For i = 0 To 7
                ' Slots used during this call get age 0, so GetFreePosition cannot take them back
                ' within the same text. Example: nine distinct glyphs in one string fill slots 0
                ' to 7, and the ninth finds no slot and gets noprint_code.
                If LCDscnu(i) < 1000 Then
                    LCDscnu(i) += 1
                End If
            Next i
            For i = 0 To txt.Length - 1
                c = txt.Chars(i)
                If mapping.ContainsKey(c) Then
                    c = mapping(c)
                End If
                If table.ContainsKey(c) Then
                    blFound = False
                    For k As Integer = 0 To 7
                        If LCDsc(k) = c Then
                            res(i) = k
                            LCDscnu(k) = 0
                            blFound = True
                            Exit For
                        End If
                    Next
                    If Not blFound Then
                        Dim PosI As Byte = GetFreePosition()
                        If PosI <= 7 Then
                            res(i) = PosI
                            NewPos.Add(PosI)
                            NewChar.Add(table(c))
                            LCDsc(PosI) = c
                            LCDscnu(PosI) = 0
                        Else
                            res(i) = noprint_code
                        End If
                    End If
                ElseIf AscW(c) > &HFF Then
                    res(i) = noavail_code
                Else
                    res(i) = CByte(AscW(c))
                End If
                ' These bytes are replaced by a space because &HC is what LCD_clear sends and &H1B
                ' begins every command sequence in SerialLCD.
                If res(i) = &HA Or res(i) = &HC Or res(i) = &HD Or res(i) = &H1B Then
                    res(i) = &H20
                End If
            Next i

            Return res
        End Function

        ''' <summary>
        ''' Picks the slot with the largest age above 0, and the lowest index on ties; returns 255
        ''' when every age is 0.
        ''' </summary>
        Private Function GetFreePosition() As Byte
            Dim FreeLongest As Integer = 0
            Dim FreeLongestPos As Byte = 255
            Dim i As Byte
            For i = 0 To 7
                If LCDscnu(i) > FreeLongest Then
                    FreeLongest = LCDscnu(i)
                    FreeLongestPos = i
                End If
            Next i
            Return FreeLongestPos
        End Function

    End Class

    ''' <summary>
    ''' Nothing while the LCD is disabled or its port failed to open; Status reports 1 only when it
    ''' is set.
    ''' </summary>
    Private Shared SerLCD As SerialLCD = Nothing
    Private Shared Last_txt As String = ""
    ''' <summary>
    ''' sel_code is repeated under a selection. noprint_code marks a glyph when no slot is free, and
    ''' noavail_code a character above &amp;HFF that has no glyph.
    ''' </summary>
    Private Shared sel_code As Byte = &HB0
    Private Shared noprint_code As Byte = &HA5
    Private Shared noavail_code As Byte = &HA5

    Public Shared Function GetCheckBox() As CheckBox
        Return Globals.ProntoMenu.VisualLCDSettings.CB_Enabled
    End Function

    Friend Shared Function Status() As Integer
        If SerLCD Is Nothing Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Resets Last_txt so that the next refresh always redraws. On success it sets BrlWidth, shows
    ''' a banner with the cursor after its end, and blocks for one second.
    ''' </summary>
    Friend Shared Sub init()
        If Not SerLCD Is Nothing Then
            SerLCD.Dispose()
            SerLCD = Nothing
        End If
        Last_txt = ""
        If Globals.ProntoMenu.VisualLCDSettings.CB_Enabled.Checked Then
            SerLCD = New SerialLCD(LCDWidth, "de")
            If SerLCD.available() Then
                init_BrlDriver()
                Dim txt As String = "Evvelio LCD (simulating " & BrlWidth.ToString & " cells)"
                RaiseEvent NewData(txt, txt.Length, 0, 0)
                SerLCD.OutputText(txt, txt.Length, 0, 0)
                System.Threading.Thread.Sleep(1000)
            Else
                SerLCD.Dispose()
                SerLCD = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws only when the device's cell count matches BrlWidth. On a mismatch BrlWidth is worked
    ''' out again, but only when no external device exists or MyBrl belongs to it. The Static Last
    ''' values keep the previous state between calls and are not cleared by init.
    ''' </summary>
    Friend Shared Sub refresh(ByVal MyBrl As Braille.clsBrlOutDev.clsMyBraille, ByVal content() As Byte, ByVal CursorPos As Integer, ByVal MarkerStart As Integer, ByVal MarkerLength As Integer)
        If Status() <> 1 Then Return
        If MyBrl.CellCnt <> BrlWidth Then
            If Braille.BrlDev_extern Is Nothing Then
                init_BrlDriver()
            ElseIf Braille.BrlDev_extern.MyBrl Is MyBrl Then
                init_BrlDriver()
            End If
            If MyBrl.CellCnt <> BrlWidth Then
                Return
            End If
        End If
        Dim b As Byte
        Dim Cursor As Integer
        Dim cont() As Byte

        Dim i As Integer
        Dim MarkS, MarkL As Integer
        Dim DispWidth As Integer = BrlWidth
        Static LastCursor As Integer = -1
        Static LastMarkS As Integer = -1
        Static LastMarkL As Integer = 0
        Dim disptext As String

        If DispWidth > LCDWidth Then DispWidth = LCDWidth

        ReDim cont(DispWidth - 1)
        ' GetUpperBound gives the last index. Example: 12 bytes with BrlWidth 18 gives len 11, so
        ' cells 12 to 17 are padded with 0 before conversion.
        Dim len As Integer = content.GetUpperBound(0)
        For i = 0 To DispWidth - 1
            If i <= len Then
                cont(i) = content(i)
            Else
                cont(i) = &H0
            End If
        Next i
        disptext = ""
        Cursor = CursorPos
        MarkS = MarkerStart
        MarkL = MarkerLength
        For Each b In cont
            disptext &= CStr(Braille.Tables.dots_to_char(b))
        Next

        ' A cursor at or beyond the width becomes -1, and OutputText then draws no cursor.
        If Cursor >= DispWidth Then Cursor = -1

        ' A marker starting beyond the width, or passed with length -1, is cleared to start -1 and
        ' length -1. OutputText then skips the selection because the length is not above 0.
        If MarkS >= DispWidth Then MarkL = -1
        If MarkL = -1 Then MarkS = -1

        ' Unchanged output is not sent again, so repeated identical refreshes cost no serial
        ' traffic.
        If disptext = Last_txt AndAlso Cursor = LastCursor AndAlso _
           ((MarkS = LastMarkS) AndAlso (MarkL = LastMarkL)) Then Return

        RaiseEvent NewData(disptext, Cursor, MarkS, MarkL)
        SerLCD.OutputText(disptext, Cursor, MarkS, MarkL)

        Last_txt = disptext
        LastCursor = Cursor
        LastMarkS = MarkS
        LastMarkL = MarkL
    End Sub

    ''' <summary>
    ''' Takes the cell count of the external device, then of the internal one, or else 0. With at
    ''' most one cell and no external device, it registers a "SerialLCD_40" device through
    ''' Braille.SetExtBrailleDevice and, if that succeeds, sets the width to 40.
    ''' </summary>
    Private Shared Sub init_BrlDriver()
        If Not Braille.BrlDev_extern Is Nothing Then
            BrlWidth = Braille.BrlDev_extern.CellCnt
        ElseIf Not Braille.BrlDev_intern Is Nothing Then
            BrlWidth = Braille.BrlDev_intern.CellCnt
        Else
            BrlWidth = 0
        End If
        If BrlWidth <= 1 AndAlso Braille.BrlDev_extern Is Nothing Then
            If Braille.SetExtBrailleDevice("SerialLCD_40", "", "") Then
                BrlWidth = 40
            End If
        End If
    End Sub
End Class
