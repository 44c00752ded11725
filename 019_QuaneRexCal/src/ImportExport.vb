' Reads and writes appointment lists in three formats picked by file extension: an XML calendar
' whose bodies are stored as hex-encoded RTF, iCalendar text, and a protocol-buffers binary. The
' outer functions only dispatch; each nested class does one format and fills or reads the caller's
' lists of non-recurring appointments (Apps), recurring ones (RApps) and time zones. The iCalendar
' reader unfolds the file into logical lines, splits each into name, parameters and value, and
' keeps a stack of compProps components opened by BEGIN and closed by END. Each closed component
' is turned into an object and added to its parent's children. The root container then yields vCal
' objects, whose events are sorted into the two lists after recurrence exceptions are tied to
' their parents by UID.
Imports ProtoBuf
Imports ProntoLib

Public Class ImportExport


    ''' <summary>
    ''' The extension test is case-insensitive; any other extension reaches the end without a
    ''' Return, so the caller gets False, the Boolean default.
    ''' </summary>
    Public Shared Function WriteToFile(ByVal Apps As List(Of Cal.App), ByVal RApps As List(Of Cal.App), fullname As String) As Boolean
        If fullname.ToLower.EndsWith(".xml") Then
            Return clsXML.WriteToFile(Apps, RApps, fullname)
        ElseIf fullname.ToLower.EndsWith(".ics") Then
            Return iCalendar.WriteToFile(Apps, RApps, fullname)
        ElseIf fullname.ToLower.EndsWith(".bin") Then
            Return bin.write(fullname, Apps, RApps)
        End If
    End Function

    ''' <summary>
    ''' Result codes: 0 success, 1 file missing, 2 unreadable calendar XML, 3 .ics or .bin read
    ''' failure or an unknown extension.
    ''' </summary>
    Public Shared Function ReadFromFile(fullname As String, ByRef TimeZones As List(Of Cal.myTimeZone), ByRef Apps As List(Of Cal.App), ByRef RApps As List(Of Cal.App)) As Integer
        ' The ByRef lists go straight to the chosen reader, which fills them in place; each reader
        ' decides for itself whether to clear them first.
        If fullname.ToLower.EndsWith(".xml") Then
            Return clsXML.ReadAppointmentsFromFile(fullname, TimeZones, Apps, RApps)
        ElseIf fullname.ToLower.EndsWith(".ics") Then
            Return iCalendar.ReadAppointmentsFromFile(fullname, TimeZones, Apps, RApps)
        ElseIf fullname.ToLower.EndsWith(".bin") Then
            Return bin.read(fullname, TimeZones, Apps, RApps)
        End If
        Return 3
    End Function

    ''' <summary>
    ''' Reads and writes the XML form: a root element holding one Timezone element and two sections
    ''' of appointment elements. Writer and reader share small text formats: booleans as
    ''' "true"/"false", dates as yyyy-MM-dd with an optional " HH:mm", and bodies as hex bytes of a
    ''' minimal RTF document.
    ''' </summary>
    Private Class clsXML
        ''' <summary>
        ''' Returns 1 if the file is missing, 2 if the text doesn't load as XML or the root element
        ''' has the wrong name, else 0. Apps and RApps are cleared before the file is checked, so
        ''' they are empty even on failure; TimeZones is appended to, not cleared.
        ''' </summary>
        Public Shared Function ReadAppointmentsFromFile(fullname As String, ByRef TimeZones As List(Of Cal.myTimeZone), ByRef Apps As List(Of Cal.App), ByRef RApps As List(Of Cal.App)) As Integer
            Apps.Clear()
            RApps.Clear()
            Dim xml_doc_root As System.Xml.XmlElement
            Dim xml_doc As System.Xml.XmlDocument
            Dim xml_content As String
            Dim xml_data_str As String
            Dim xml_prontocal As System.Xml.XmlElement

            xml_doc = New System.Xml.XmlDocument
            ' With no resolver, loading fetches no external resources such as DTDs or external
            ' entities named in the file.
            xml_doc.XmlResolver = Nothing
            If System.IO.File.Exists(fullname) = True Then
                Dim sr As System.IO.StreamReader
                ' The text is read as UTF-16, the encoding the writer names in its XML
                ' declaration; a byte order mark in the file still takes precedence, since this
                ' StreamReader constructor detects one.
                sr = New System.IO.StreamReader(fullname, System.Text.Encoding.Unicode)
                xml_content = sr.ReadToEnd
                sr.Close()
                Try
                    xml_doc.LoadXml(xml_content)
                Catch ex As Exception
                    Return 2
                End Try
            Else
                Return 1
            End If

            xml_prontocal = xml_doc.DocumentElement
            If xml_prontocal Is Nothing OrElse xml_prontocal.Name <> "Pronto_Calendar" Then
                Return 2
            Else
                xml_data_str = ""
                ' Only the first Timezone child counts. If FindTZfromName finds no zone for its
                ' text, the clock's current zone is used instead.
                For Each xml_doc_root In xml_prontocal.ChildNodes
                    If xml_doc_root.Name = "Timezone" Then
                        xml_data_str = xml_doc_root.InnerText
                        Exit For
                    End If
                Next
                Dim tz = Cal.myTimeZone.FindTZfromName(xml_data_str)
                If tz Is Nothing Then tz = Clock.TimeZone
                ' Every appointment below is read in TimeZones(0), and the XML format has no
                ' per-appointment zone.
                TimeZones.Add(New Cal.myTimeZone(tz.StandardName, tz))

                Dim cnt = 1
                Dim xml_app As System.Xml.XmlElement
                ' The section names decide which list an entry joins; the child element names
                ' (App_1, RApp_1 and so on) are ignored, so any number of entries in any order is
                ' accepted.
                For Each xml_doc_root In xml_prontocal.ChildNodes
                    If xml_doc_root.Name = "Nonrecurring_Appointments" Then
                        For Each xml_app In xml_doc_root.ChildNodes
                            Apps.Add(ReadApp(xml_app, TimeZones(0)))
                            cnt = cnt + 1
                        Next
                    ElseIf xml_doc_root.Name = "Recurring_Appointments" Then
                        For Each xml_app In xml_doc_root.ChildNodes
                            RApps.Add(ReadApp(xml_app, TimeZones(0)))
                            cnt = cnt + 1
                        Next
                    End If
                Next
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Builds one appointment from the child elements of AppXML, matched by exact name in
        ''' whatever order they appear. It starts as nonrecurring; only an AppointmentRecurrence
        ''' child changes AppType. ID_Parent is passed only when reading an exception's replacement
        ''' appointment, so that it shares its parent's ID.
        ''' </summary>
        Private Shared Function ReadApp(AppXML As System.Xml.XmlElement, ByVal timezone As Cal.myTimeZone, Optional ID_Parent As String = "") As Cal.App
            Dim ret As Cal.App
            Dim xml As System.Xml.XmlElement
            Dim dur As TimeSpan
            Dim tmp As String

            ret = New Cal.App(True)
            ret.AppType = Cal.enAppType.nonrecurring

            For Each xml In AppXML
                Select Case xml.Name
                    Case "Id" : ret.ID = xml.InnerText
                    Case "Subject" : ret.Subject = xml.InnerText
                    Case "Location" : ret.Location = xml.InnerText
                    Case "Body" : ret.Body = xml.InnerText
                    ' BodyInk replaces Body with the text decoded from hex RTF. If decoding
                    ' throws, Body keeps whatever it had, for example from a plain Body element
                    ' read earlier.
                    Case "BodyInk"
                        Try
                            tmp = GetBodyInkString_FromHex(xml.InnerText)
                            ret.Body = tmp
                        Catch ex As Exception

                        End Try
                    Case "Reminder" : GetReminder(xml.InnerText, ret)
                    ' Start and End are plain local times in the file's single zone; an unreadable
                    ' date gives DateTime.MinValue, not an error.
                    Case "Start" : ret.iStart = New Cal.iDate(GetDate(xml.InnerText), Cal.iDate.enDatType.dateTime, Cal.iDate.enTzType.tz, timezone, timezone.id)
                    Case "End" : ret.iEnd = New Cal.iDate(GetDate(xml.InnerText), Cal.iDate.enDatType.dateTime, Cal.iDate.enTzType.tz, timezone, timezone.id)
                    Case "Sensitivity" : ret.Sensitivity = GetSensitivity(xml.InnerText)
                    Case "BusyStatus" : ret.BusyStatus = GetBusyStatus(xml.InnerText)
                    Case "AllDayEvent" : ret.AllDayEvent = (xml.InnerText = "true")
                    ' This appointment-level DurationMinutes is used only below, for recurring
                    ' all-day events; a timed recurring event carries its duration inside
                    ' AppointmentRecurrence instead.
                    Case "DurationMinutes" : dur = TimeSpan.FromMinutes(GetLong(xml.InnerText))
                    ' The writer puts AllDayEvent before AppointmentRecurrence, so
                    ' ReadRecurrencePattern can already see AllDayEvent when it decides whether to
                    ' set the end.
                    Case "AppointmentRecurrence" : ReadRecurrencePattern(xml, ret, timezone)
                    Case "Categories" : ret.Categories = xml.InnerText
                    ' Children whose names start with recipient_ are read as recipients; any other
                    ' unknown element is skipped.
                    Case Else
                        If xml.Name.StartsWith("recipient_") Then
                            ret.Recipients.Add(GetRecipient(xml))
                        Else
                            tmp = xml.Name
                        End If
                End Select
            Next

            ' All-day ends are rebuilt to match how AddAppointment wrote them. A recurring event
            ' gets start plus the stored duration (zero if none was stored). A non-recurring one
            ' was saved with End set to its last day, so one day is added back: a one-day event
            ' saved with End equal to its start day ends at the following midnight again.
            If ret.AllDayEvent Then
                If ret.IsRecurring Then
                    ret.iEnd = ret.iStart.clone
                    ret.iEnd.Add(dur)
                Else

                    ret.iEnd.AddDays(1)
                End If
                ' Both dates are switched to date-only after the arithmetic above, so the added
                ' day or duration is applied first.
                ret.iStart.datType = Cal.iDate.enDatType.dateOnly
                ret.iEnd.datType = Cal.iDate.enDatType.dateOnly

            End If


            ' An exception's own Id element, if any, is overwritten by the parent's ID; a
            ' top-level appointment without an Id gets a newly created one.
            If ID_Parent <> "" Then
                ret.ID = ID_Parent
            Else
                If ret.ID = "" Then
                    ret.createID()
                End If
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Expects exactly four comma-separated fields, as AddReminder writes them: reminder on,
        ''' minutes before start, sound on, sound file. With any other count, for example a sound
        ''' file name that contains a comma, the reminder fields are left untouched.
        ''' </summary>
        Private Shared Sub GetReminder(txt As String, ByRef app As Cal.App)
            Dim parts As String()
            parts = txt.Split(CChar(","))
            If parts.GetUpperBound(0) <> 3 Then Return

            app.ReminderSet = (parts(0) = "true")
            ' A minutes field that doesn't parse keeps the earlier minutes value, while the other
            ' three fields are still set.
            Try
                app.ReminderMinutesBeforeStart = Convert.ToInt32(parts(1))
            Catch ex As Exception

            End Try
            app.ReminderSound = (parts(2) = "true")
            app.ReminderSoundFile = parts(3)
        End Sub

        ''' <summary>
        ''' Parses the fixed-position text written by the DateTime AddChild: year at positions 0-3,
        ''' month at 5-6, day at 8-9, and optionally hour at 11-12 and minute at 14-15. Text shorter
        ''' than 10 characters or a bad date gives DateTime.MinValue; a date followed by an
        ''' unreadable time gives that date at midnight.
        ''' </summary>
        Private Shared Function GetDate(txt As String) As DateTime
            Dim d As DateTime = DateTime.MinValue
            Dim y As Integer, m As Integer, day_ As Integer, h As Integer, min As Integer

            If txt.Length < 10 Then Return d
            Try
                y = Convert.ToInt32(txt.Substring(0, 4))
                m = Convert.ToInt32(txt.Substring(5, 2))
                day_ = Convert.ToInt32(txt.Substring(8, 2))
                d = New DateTime(y, m, day_)
            Catch ex As Exception
                Return d
            End Try
            ' Ten to fifteen characters mean a date without a time, which is how the writer stores
            ' midnight.
            If txt.Length < 16 Then Return d
            Try
                h = Convert.ToInt32(txt.Substring(11, 2))
                min = Convert.ToInt32(txt.Substring(14, 2))
                d = d.Date.AddHours(h).AddMinutes(min)
            Catch ex As Exception
                Return d
            End Try

            Return d
        End Function

        ''' <summary>
        ''' Any text that doesn't parse as an integer falls back to Normal, the value AddAppointment
        ''' omits.
        ''' </summary>
        Private Shared Function GetSensitivity(txt As String) As Cal.enSensitivity
            Dim ret As Cal.enSensitivity = Cal.enSensitivity.Normal
            Dim d As Integer
            Try
                d = Integer.Parse(txt)
                ret = CType(d, Cal.enSensitivity)
            Catch ex As Exception
                ret = Cal.enSensitivity.Normal
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Any text that doesn't parse as an integer falls back to Busy, the value AddAppointment
        ''' omits.
        ''' </summary>
        Private Shared Function GetBusyStatus(txt As String) As Cal.enBusyStatus
            Dim ret As Cal.enBusyStatus = Cal.enBusyStatus.Busy
            Dim d As Integer
            Try
                d = Integer.Parse(txt)
                ret = CType(d, Cal.enBusyStatus)
            Catch ex As Exception
                ret = Cal.enBusyStatus.Busy
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Empty or unparsable text gives 0; GetInt32 below follows the same rule for Integer.
        ''' </summary>
        Private Shared Function GetLong(txt As String) As Long
            Dim l As Long
            Try
                l = Long.Parse(txt)
            Catch ex As Exception
                l = 0
            End Try
            Return l
        End Function

        Private Shared Function GetInt32(txt As String) As Integer
            Dim i As Integer
            Try
                i = Integer.Parse(txt)
            Catch ex As Exception
                i = 0
            End Try
            Return i
        End Function

        ''' <summary>
        ''' Name and Address are matched without regard to case; a missing child leaves that part as
        ''' an empty string.
        ''' </summary>
        Private Shared Function GetRecipient(RecipientXML As System.Xml.XmlElement) As Cal.Recipient
            Dim xml As System.Xml.XmlElement
            Dim name_ As String = ""
            Dim adr As String = ""
            For Each xml In RecipientXML.ChildNodes
                Select Case xml.Name.ToLower
                    Case "Name".ToLower : name_ = xml.InnerText
                    Case "Address".ToLower : adr = xml.InnerText

                End Select
            Next
            Return New Cal.Recipient(name_, adr)
        End Function

        ''' <summary>
        ''' Reads the recurrence element written by AddRecurrenceData into a new Cal.Rec and
        ''' attaches it to a. RecurrenceType is the numeric enAppType value, so the enum's numbers
        ''' must stay the same for old files to load. The writer stores no Start or End for
        ''' recurring events, so iStart comes from PatternStart here and iEnd from the duration
        ''' after the loop.
        ''' </summary>
        Private Shared Sub ReadRecurrencePattern(RecPatternXML As System.Xml.XmlElement, ByRef a As Cal.App, timezone As Cal.myTimeZone)
            Dim xml As System.Xml.XmlElement
            Dim Rec As New Cal.Rec
            Dim dEnd As DateTime = DateTime.MaxValue
            Dim noEndDate As Boolean = False
            ' TimeSpan.MinValue marks "no DurationMinutes element", so a stored duration of zero
            ' can still be told apart and applied.
            Dim dur As TimeSpan = TimeSpan.MinValue

            For Each xml In RecPatternXML.ChildNodes
                Select Case xml.Name
                    Case "RecurrenceType"
                        a.AppType = CType(GetLong(xml.InnerText), Cal.enAppType)
                    Case "Instance"
                        Rec.Instance = GetInt32(xml.InnerText)
                    Case "Interval"
                        Rec.Interval = GetInt32(xml.InnerText)
                    Case "DaysOfWeekMask"
                        Rec.DaysOfWeek = CType(GetLong(xml.InnerText), Cal.enDaysOfWeek)
                    Case "DayOfMonth"
                        Rec.DayOfMonth = GetInt32(xml.InnerText)
                    Case "MonthOfYear"
                        Rec.MonthOfYear = GetInt32(xml.InnerText)
                    Case "PatternStart"
                        a.iStart = New Cal.iDate(GetDate(xml.InnerText), Cal.iDate.enDatType.dateTime, Cal.iDate.enTzType.tz, timezone, timezone.id)
                    Case "PatternEndDate"
                        dEnd = GetDate(xml.InnerText)
                    Case "DurationMinutes"
                        dur = TimeSpan.FromMinutes(GetLong(xml.InnerText))
                    Case "NoEndDate"
                        noEndDate = (xml.InnerText = "true")
                    Case "Occurrences"
                        System.Diagnostics.Debugger.Break()
                    Case "Exceptions"
                        ' Exceptions are read with the same zone and with a as their parent, so
                        ' they take a's ID.
                        ReadExceptions(xml, Rec, a, timezone)
                End Select
            Next
            ' PatternEndDate holds only a date. The start's time of day is added, so an occurrence
            ' at 09:00 on the end day is still at or before PatternEnd. With NoEndDate true, the
            ' pattern has no end (DateTime.MaxValue).
            If noEndDate Then
                Rec.PatternEnd = DateTime.MaxValue
            Else
                Rec.PatternEnd = dEnd.Date.Add(a.start_.TimeOfDay)
            End If
            ' All-day recurring events get their end in ReadApp from the appointment-level
            ' duration, so the end is set here only for timed events.
            If Not a.AllDayEvent And dur <> TimeSpan.MinValue Then
                a.iEnd = a.iStart.clone
                a.iEnd.Add(dur)
            End If
            a.Rec = Rec
        End Sub
        ''' <summary>
        ''' Reads each Exc_ child into an exception appointment. OriginalDate names the occurrence
        ''' it replaces, Deleted marks an occurrence that is dropped, and Appointment holds the
        ''' replacement data. A deleted entry without replacement data becomes a blank App; an entry
        ''' with neither is skipped.
        ''' </summary>
        Private Shared Sub ReadExceptions(ExcXML As System.Xml.XmlElement, ByRef RecPattern As Cal.Rec, ParentApp As Cal.App, timezone As Cal.myTimeZone)
            Dim a As System.Xml.XmlElement
            For Each a In ExcXML.ChildNodes
                If a.Name.StartsWith("Exc_") Then
                    Dim ex As Cal.App
                    Dim xml As System.Xml.XmlElement
                    Dim ref As DateTime = DateTime.MinValue
                    Dim delete As Boolean = False
                    ex = Nothing
                    For Each xml In a.ChildNodes
                        Select Case xml.Name
                            Case "OriginalDate"
                                ' The writer stores only the date part of Exc_refstart, so ref
                                ' comes back at midnight of that occurrence's day.
                                ref = GetDate(xml.InnerText)
                            Case "Deleted"
                                delete = (xml.InnerText = "true")
                            Case "Appointment"
                                ex = ReadApp(xml, timezone, ParentApp.ID)
                        End Select
                    Next
                    If ex Is Nothing And delete Then
                        ex = New Cal.App(True)
                    End If
                    If ex IsNot Nothing Then
                        ' These settings override what ReadApp set, turning the result into an
                        ' exception linked both ways: the parent's Rec lists it, and it points
                        ' back to the parent.
                        ex.AppType = Cal.enAppType.RecurrenceException
                        ex.Exc_refstart = ref
                        ex.Exc_delete = delete
                        ex.Exc_parent = ParentApp
                        RecPattern.exceptions.Add(ex)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes both lists into one XML document. Sort works in place, so the caller's lists come
        ''' back sorted. The zone written is the clock's current zone, whose StandardName the reader
        ''' looks up with FindTZfromName. Returns True only if the save succeeds.
        ''' </summary>
        Public Shared Function WriteToFile(ByVal Apps As List(Of Cal.App), ByVal RApps As List(Of Cal.App), filename As String) As Boolean
            Dim a As Cal.App
            Dim cal_doc As System.Xml.XmlDocument
            Dim xml_declaration As System.Xml.XmlDeclaration
            Dim xml_root, xml_parent As System.Xml.XmlElement
            Dim cnt As Integer
            Dim ret As Boolean = False

            Apps.Sort()
            RApps.Sort()

            cal_doc = New System.Xml.XmlDocument
            ' The declaration names UTF-16, which is the encoding ReadAppointmentsFromFile uses to
            ' read the file back.
            xml_declaration = cal_doc.CreateXmlDeclaration("1.0", "UTF-16", "")
            cal_doc.AppendChild(xml_declaration)
            xml_root = cal_doc.CreateElement("Pronto_Calendar")
            cal_doc.AppendChild(xml_root)

            xml_parent = cal_doc.CreateElement("Timezone")
            xml_parent.InnerText = Clock.TimeZone.StandardName
            xml_root.AppendChild(xml_parent)

            xml_parent = cal_doc.CreateElement("Nonrecurring_Appointments")
            cnt = 1
            xml_root.AppendChild(xml_parent)
            For Each a In Apps
                ' The running number only makes each element name distinct; the reader ignores
                ' these names.
                AddAppointment(xml_parent, "App_" & cnt.ToString, a, False)
                cnt = cnt + 1
            Next

            xml_parent = cal_doc.CreateElement("Recurring_Appointments")
            cnt = 1
            xml_root.AppendChild(xml_parent)
            For Each a In RApps
                AddAppointment(xml_parent, "RApp_" & cnt.ToString, a, False)
                cnt = cnt + 1
            Next
            Try
                ' An existing file is deleted before saving; any exception from the delete or the
                ' save leaves ret False.
                If System.IO.File.Exists(filename) Then System.IO.File.Delete(filename)
                cal_doc.Save(filename)
                ret = True
            Catch ex As Exception

            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Writes lower-case "true" or "false", the exact text the reader compares with.
        ''' </summary>
        Private Shared Sub AddChild(e As System.Xml.XmlElement, key As String, value As Boolean)
            Dim ee As System.Xml.XmlElement
            ee = e.OwnerDocument.CreateElement(key)
            If value Then
                ee.InnerText = "true"
            Else
                ee.InnerText = "false"
            End If
            e.AppendChild(ee)
        End Sub
        Private Shared Sub AddChild(e As System.Xml.XmlElement, key As String, value As String)
            Dim ee As System.Xml.XmlElement = e.OwnerDocument.CreateElement(key)
            ee.InnerText = value
            e.AppendChild(ee)
        End Sub
        Private Shared Sub AddChild(e As System.Xml.XmlElement, key As String, value As Long)
            Dim ee As System.Xml.XmlElement
            ee = e.OwnerDocument.CreateElement(key)
            ee.InnerText = value.ToString
            e.AppendChild(ee)
        End Sub
        ''' <summary>
        ''' Writes each byte as two lower-case hex digits, padding single digits: byte 10 becomes
        ''' "0a". GetBodyInkString_FromHex reverses this two characters at a time.
        ''' </summary>
        Private Shared Sub AddChild(e As System.Xml.XmlElement, key As String, value() As Byte)
            Dim ee As System.Xml.XmlElement
            Dim b As Byte
            ee = e.OwnerDocument.CreateElement(key)

            Dim s = ""
            Dim s2 As String
            For Each b In value
                s2 = Convert.ToString(b, 16)
                If s2.Length = 1 Then s2 = "0" & s2
                s = s & s2
            Next
            ee.InnerText = s
            e.AppendChild(ee)
        End Sub

        ''' <summary>
        ''' Writes yyyy-MM-dd and appends " HH:mm" only when hour or minute is non-zero; seconds and
        ''' smaller units are dropped. For example, 9:05 adds " 09:05", while midnight writes the
        ''' date alone, which GetDate reads back as midnight.
        ''' </summary>
        Private Shared Sub AddChild(e As System.Xml.XmlElement, key As String, value As DateTime)
            Dim ee As System.Xml.XmlElement = e.OwnerDocument.CreateElement(key)
            Dim s As String = value.Year.ToString & "-"

            If value.Month < 10 Then s = s & "0"
            s = s & value.Month.ToString & "-"

            If value.Day < 10 Then s = s & "0"
            s = s & value.Day.ToString

            If value.Hour <> 0 Or value.Minute <> 0 Then
                s = s & " "
                If value.Hour < 10 Then s = s & "0"
                s = s & value.Hour.ToString & ":"

                If value.Minute < 10 Then s = s & "0"
                s = s & value.Minute.ToString
            End If
            ee.InnerText = s
            e.AppendChild(ee)
        End Sub

        ''' <summary>
        ''' Writes one appointment under e. Optional fields are left out when they hold Normal, Busy
        ''' or empty text. The body is always written as BodyInk, never as plain text, and
        ''' recipients are skipped for all-day events. IsException is True for an exception's
        ''' replacement data, which must not carry its own recurrence block.
        ''' </summary>
        Private Shared Sub AddAppointment(e As System.Xml.XmlElement, key As String, app As Cal.App, IsException As Boolean)
            Dim xml_a As System.Xml.XmlElement

            xml_a = e.OwnerDocument.CreateElement(key)
            e.AppendChild(xml_a)

            AddChild(xml_a, "Id", app.ID)
            If app.Subject <> "" Then AddChild(xml_a, "Subject", app.Subject)
            If app.Location <> "" Then AddChild(xml_a, "Location", app.Location)
            AddChild(xml_a, "BodyInk", GetBodyInk(app.Body))
            AddReminder(xml_a, app)
            If app.Sensitivity <> Cal.enSensitivity.Normal Then AddChild(xml_a, "Sensitivity", CLng(app.Sensitivity))
            If app.BusyStatus <> Cal.enBusyStatus.Busy Then AddChild(xml_a, "BusyStatus", CLng(app.BusyStatus))
            If app.Categories <> "" Then AddChild(xml_a, "Categories", app.Categories)
            If Not app.AllDayEvent AndAlso app.Recipients IsNot Nothing AndAlso app.Recipients.Count > 0 Then AddRecipients(xml_a, app)


            Dim dat_added As Boolean = False
            If app.AllDayEvent And Not dat_added Then AddChild(xml_a, "AllDayEvent", app.AllDayEvent)

            ' Recurring appointments get no Start or End; their times travel as PatternStart plus
            ' a duration.
            If Not IsException AndAlso app.IsRecurring Then
                AddRecurrenceData(xml_a, app)
                If app.AllDayEvent Then
                    ' For all-day recurring events the duration is written at appointment level,
                    ' which is where ReadApp looks for it; for example, a two-day event writes
                    ' 2880.
                    AddChild(xml_a, "DurationMinutes", Convert.ToInt64((app.end_ - app.start_).TotalMinutes))
                End If
            Else
                If dat_added Then
                    ' do nothing
                ElseIf app.AllDayEvent Then
                    ' The all-day end is written as its last day, one day before the exclusive
                    ' end; for a one-day event, End equals Start. ReadApp adds the day back.
                    AddChild(xml_a, "Start", app.start_.Date)
                    AddChild(xml_a, "End", app.end_.Date.AddDays(-1))
                Else
                    AddChild(xml_a, "Start", app.start_)
                    AddChild(xml_a, "End", app.end_)

                End If
            End If
        End Sub
        ''' <summary>
        ''' Joins the four reminder fields with commas in the order GetReminder expects. The sound
        ''' file goes last and unescaped, and GetReminder accepts only exactly four parts.
        ''' </summary>
        Private Shared Sub AddReminder(e As System.Xml.XmlElement, app As Cal.App)
            Dim txt As String
            If app.ReminderSet Then txt = "true," Else txt = "false,"
            txt = txt & app.ReminderMinutesBeforeStart.ToString & ","
            If app.ReminderSound Then txt = txt & "true," Else txt = txt & "false,"
            txt = txt & app.ReminderSoundFile
            AddChild(e, "Reminder", txt)
        End Sub
        ''' <summary>
        ''' Numbers recipients recipient_1, recipient_2 and so on; the reader matches only the
        ''' recipient_ prefix, so the numbers serve just to make the names distinct.
        ''' </summary>
        Private Shared Sub AddRecipients(e As System.Xml.XmlElement, app As Cal.App)
            Dim cnt As Integer = 1
            Dim recipientXML As System.Xml.XmlElement
            For Each r As Cal.Recipient In app.Recipients
                recipientXML = e.OwnerDocument.CreateElement("recipient_" & cnt.ToString)
                e.AppendChild(recipientXML)
                AddChild(recipientXML, "Name", r.Name)
                AddChild(recipientXML, "Address", r.Address)
                cnt = cnt + 1
            Next
        End Sub
        ''' <summary>
        ''' Writes the recurrence block: type number, type-specific fields, pattern start (date only
        ''' for all-day), end information, the duration for timed events, and an Exceptions list.
        ''' NoEndDate is written as true or false every time; PatternEndDate is written only for a
        ''' real end and only as a date, which ReadRecurrencePattern pairs with the start time.
        ''' </summary>
        Private Shared Sub AddRecurrenceData(e As System.Xml.XmlElement, app As Cal.App)
            Dim xml_elem As System.Xml.XmlElement
            xml_elem = e.OwnerDocument.CreateElement("AppointmentRecurrence")
            e.AppendChild(xml_elem)

            AddChild(xml_elem, "RecurrenceType", CLng(app.AppType))
            AddTypeDependentInfos(xml_elem, app)
            If app.AllDayEvent Then
                AddChild(xml_elem, "PatternStart", app.start_.Date)
            Else
                AddChild(xml_elem, "PatternStart", app.start_)
            End If
            AddChild(xml_elem, "NoEndDate", app.Rec.PatternEnd = DateTime.MaxValue)
            If app.Rec.PatternEnd <> DateTime.MaxValue Then AddChild(xml_elem, "PatternEndDate", app.Rec.PatternEnd.Date)
            If Not app.AllDayEvent Then
                AddChild(xml_elem, "DurationMinutes", Convert.ToInt64((app.end_ - app.start_).TotalMinutes))
            End If
            ' The Exceptions element is omitted when the list is empty, and ReadRecurrencePattern
            ' treats a missing element the same as an empty one.
            If app.Rec.exceptions.Count > 0 Then
                Dim xml_exceptions As System.Xml.XmlElement
                xml_exceptions = xml_elem.OwnerDocument.CreateElement("Exceptions")
                xml_elem.AppendChild(xml_exceptions)
                Dim cnt As Integer = 1
                For Each ex As Cal.App In app.Rec.exceptions
                    AddException(xml_exceptions, "Exc_" & cnt.ToString, ex)
                    cnt = cnt + 1
                Next
            End If
        End Sub
        ''' <summary>
        ''' Writes only the fields each recurrence kind uses. Interval goes for every kind except
        ''' the two yearly ones; MonthOfYear for both yearly kinds; DayOfMonth for Monthly and
        ''' Yearly; Instance for the by-number kinds; DaysOfWeekMask for Weekly and the by-number
        ''' kinds. Daily thus gets Interval alone. Fields not written keep whatever a new Cal.Rec
        ''' holds when read back.
        ''' </summary>
        Private Shared Sub AddTypeDependentInfos(e As System.Xml.XmlElement, app As Cal.App)
            Dim rec As Cal.Rec = app.Rec
            Select Case app.AppType
                Case Cal.enAppType.Yearly, Cal.enAppType.YearByNumber
                Case Else
                    AddChild(e, "Interval", CLng(rec.Interval))
            End Select
            If app.AppType = Cal.enAppType.Yearly Or app.AppType = Cal.enAppType.YearByNumber Then
                AddChild(e, "MonthOfYear", CLng(rec.MonthOfYear))
            End If
            If app.AppType = Cal.enAppType.Monthly Or app.AppType = Cal.enAppType.Yearly Then
                AddChild(e, "DayOfMonth", CLng(rec.DayOfMonth))
            End If
            If app.AppType = Cal.enAppType.MonthByNumber Or app.AppType = Cal.enAppType.YearByNumber Then
                AddChild(e, "Instance", CLng(rec.Instance))
            End If
            If app.AppType = Cal.enAppType.Weekly Or app.AppType = Cal.enAppType.MonthByNumber Or app.AppType = Cal.enAppType.YearByNumber Then
                AddChild(e, "DaysOfWeekMask", CLng(rec.DaysOfWeek))
            End If
        End Sub

        ''' <summary>
        ''' A deleted occurrence is stored as OriginalDate plus Deleted only; a changed one stores
        ''' its full data with IsException True, so no recurrence block is nested inside it.
        ''' </summary>
        Private Shared Sub AddException(e As System.Xml.XmlElement, key As String, ex As Cal.App)
            Dim xml_ex As System.Xml.XmlElement
            xml_ex = e.OwnerDocument.CreateElement(key)
            e.AppendChild(xml_ex)
            AddChild(xml_ex, "OriginalDate", ex.Exc_refstart.Date)
            If ex.Exc_delete Then
                AddChild(xml_ex, "Deleted", ex.Exc_delete)
            Else
                AddAppointment(xml_ex, "Appointment", ex, True)
            End If
        End Sub


        ''' <summary>
        ''' Turns pairs of hex digits into bytes; integer division drops a trailing odd character.
        ''' The bytes are decoded as code page 1252 and stripped of RTF. Invalid hex makes
        ''' Convert.ToByte throw, which ReadApp catches.
        ''' </summary>
        Public Shared Function GetBodyInkString_FromHex(ByVal HexInk As String) As String
            Dim buf() As Byte
            Dim cnt As Integer
            Dim anz As Integer

            anz = HexInk.Length \ 2
            ReDim buf(anz - 1)
            cnt = 0
            For cnt = 0 To anz - 1
                buf(cnt) = Convert.ToByte(HexInk.Substring(cnt * 2, 2), 16)
            Next
            Dim str = get_str(buf)
            Return decode_rtf(str)
        End Function

        ''' <summary>
        ''' Decodes the whole array with code page 1252, the same single-byte encoding GetBodyInk
        ''' uses.
        ''' </summary>
        Private Shared Function get_str(b() As Byte) As String
            Dim encoding As System.Text.Encoding
            encoding = System.Text.Encoding.GetEncoding(1252)

            Dim ret As String
            Dim utf8_str = encoding.GetString(b, 0, b.GetLength(0))
            ret = utf8_str
            Return ret
        End Function

        Private Shared Function decode_rtf(ByVal rtf_str As String) As String
            Dim cr As Char
            Dim ret As String = ""
            Dim depth As Integer = 0
            Dim tagflag As Integer
            Dim tag As String = ""

            ' Escaped spaces are turned into real spaces before the scan, so they are kept as text
            ' and don't start a tag.
            rtf_str = rtf_str.Replace("\'20", " ")

            depth = 0
            tagflag = 0
            For Each cr In rtf_str
                Select Case cr
                    Case "{"
                        If tagflag > 0 Then DoTag(tag, depth, ret)
                        depth = depth + 1
                        tagflag = 0
                    Case "}"
                        If tagflag > 0 Then DoTag(tag, depth, ret)
                        ' The trailing zero byte that GetBodyInk appends comes after the final
                        ' brace, at depth 0, so it is never added to the text.
                        depth = depth - 1
                        tagflag = 0
                    Case "\"
                        If tagflag > 0 Then DoTag(tag, depth, ret)
                        tagflag = 1
                        tag = ""
                    Case " "
                        If tagflag > 0 Then
                            DoTag(tag, depth, ret)
                            tagflag = 0
                        ElseIf depth = 1 Then
                            ret = ret & " "
                        End If
                    Case Chr(13), Chr(10)
                        If tagflag > 0 Then DoTag(tag, depth, ret)
                        tagflag = 0
                    Case Else
                        If tagflag = 0 And depth = 1 Then
                            ret = ret & cr
                        End If
                        If tagflag = 1 Then
                            tag = tag & cr
                            ' A tag such as 'e4 is complete after three characters, so a letter
                            ' straight after it is body text, not part of the tag.
                            If tag.Length = 3 AndAlso tag.StartsWith("'") Then
                                DoTag(tag, depth, ret)
                                tagflag = 0
                            ElseIf tag.Length >= 3 AndAlso tag.StartsWith("u") AndAlso Not Char.IsNumber(tag(tag.Length - 1)) Then
                                DoTag(tag, depth, ret)
                                tagflag = 0
                            End If
                        End If
                End Select
            Next
            Return ret.Trim
        End Function

        ''' <summary>
        ''' Applies a finished control word to str, but only at depth 1. For a u tag, the first and
        ''' last characters are cut off: "u8364?" gives 8364, appended as that UTF-16 code unit. A
        ''' number that doesn't parse is skipped.
        ''' </summary>
        Private Shared Sub DoTag(ByVal Tag As String, ByVal level As Integer, ByRef str As String)
            If level <> 1 Then Exit Sub
            Dim i As Integer

            If Tag.StartsWith("u") Then
                Try
                    i = Convert.ToInt32(Tag.Substring(1, Tag.Length - 2))
                    str = str & ChrW(i)
                Catch ex As Exception

                End Try
            Else
                ' Only these hex escapes are mapped back, the same ones GetBodyInk
                ' writes; any other \'xx is dropped.
                Select Case Tag
                    ' \par becomes a lone carriage return, not CR LF, so text with CR LF breaks
                    ' comes back with CR only.
                    Case "par" : str = str & vbCr
                    Case "'5c" : str = str & "\"
                    Case "'7b" : str = str & "{"
                    Case "'7d" : str = str & "}"
                    Case "'e4" : str = str & "ä"
                    Case "'f6" : str = str & "ö"
                    Case "'fc" : str = str & "ü"
                    Case "'c4" : str = str & "Ä"
                    Case "'d6" : str = str & "Ö"
                    Case "'dc" : str = str & "Ü"
                    Case "'df" : str = str & "ß"
                End Select
            End If
        End Sub

        Public Shared Function GetBodyInk(txt As String) As Byte()
            Dim b() As Byte
            Dim d As Char
            Dim rtf As System.Text.StringBuilder
            Dim str As String
            Dim enc As System.Text.Encoding

            ' Backslash and braces go out as hex escapes first, so the escapes added below
            ' stay intact.
            txt = txt.Replace("\", "\'5c")
            txt = txt.Replace("{", "\'7b")
            txt = txt.Replace("}", "\'7d")
            ' Line breaks go out as \par, which DoTag turns back into a break.
            txt = txt.Replace(vbCrLf, "\par ")
            txt = txt.Replace(vbCr, "\par ")
            txt = txt.Replace(vbLf, "\par ")
            txt = txt.Replace("ä", "\'e4")
            txt = txt.Replace("ö", "\'f6")
            txt = txt.Replace("ü", "\'fc")
            txt = txt.Replace("Ä", "\'c4")
            txt = txt.Replace("Ö", "\'d6")
            txt = txt.Replace("Ü", "\'dc")
            txt = txt.Replace("ß", "\'df")

            rtf = New System.Text.StringBuilder
            For Each d In txt
                If AscW(d) > 255 Then
                    rtf.Append("\u")
                    rtf.Append(AscW(d).ToString)
                    rtf.Append("?")
                Else
                    rtf.Append(d)
                End If
            Next
            ' Wrapping the text in one outer group places the body at depth 1, the only level
            ' decode_rtf keeps; the rtf1 control word is dropped there.
            str = "{\rtf1 " & rtf.ToString & "}"

            enc = System.Text.Encoding.GetEncoding(1252)
            ' Code page 1252 gives one byte per character, so GetBytes returns str.Length bytes;
            ' the ReDim Preserve below adds one slot, which is set to a terminating zero.
            ReDim b(str.Length)
            b = enc.GetBytes(str)
            ' b enthält jetzt die binäre Repräsentation in ANSI-Zeichensatz.
            ReDim Preserve b(str.Length)
            b(str.Length) = 0
            Return b
        End Function
    End Class

    ''' <summary>
    ''' Parses and writes iCalendar text. Reading unfolds lines, builds a tree of compProps with a
    ''' BEGIN/END stack, and converts each closed component into an object: vCal, Cal.App, vTZ,
    ''' vTZRule, vAlarm or container. Writing emits VCALENDAR, the known time zones and every
    ''' appointment through a CalString that folds long lines.
    ''' </summary>
    Public Class iCalendar
        ''' <summary>
        ''' Collects the raw properties of one component between its BEGIN and END, plus the objects
        ''' built from its nested components in children. srcBegin and srcEnd are indexes into the
        ''' unfolded line list, used to copy the component's source text into the appointment. Text
        ''' fields that start as Nothing let convertVevent tell an absent property from an empty
        ''' one.
        ''' </summary>
        Public Class compProps
            Public srcBegin As Integer
            Public srcEnd As Integer
            Public type As String = ""
            Public children As New ArrayList()

            Public attach As String = ""
            Public categories As String = Nothing
            Public class_ As String = Nothing
            Public comment As String = ""
            Public description As String = Nothing
            Public geo As String = ""
            Public location As String = Nothing
            Public percent_complete As String = ""
            Public priority As String = ""
            Public resources As String = ""
            Public status As String = ""
            Public summary As String = Nothing

            Public completed As String = ""
            Public dtend As Cal.iDate = Nothing
            Public due As String = ""
            Public dtstart As Cal.iDate = Nothing
            Public duration As iDuration = Nothing
            Public freebusy As String = ""
            Public transp As String = Nothing

            Public tzid As String = ""
            Public tzname As String = ""
            Public tzoffsetfrom As String = ""
            Public tzoffsetto As String = ""
            Public tzurl As String = ""

            Public attendee As String = ""
            Public contact As String = ""
            Public organizer As String = ""
            Public recurrence_id As Cal.iDate = Nothing
            Public related_to As String = ""
            Public url As String = ""
            Public uid As String = ""

            Public exdate() As Cal.iDate
            Public rdate As String = ""
            Public rrule As String = ""

            Public action As String = ""
            Public repeat As String = ""
            Public trigger As iTrigger = Nothing

            Public created As Cal.iDate = Nothing
            Public dtstamp As Cal.iDate = Nothing
            Public last_modified As Cal.iDate = Nothing
            Public sequence As String = ""
            Public request_status As String = ""

            Public calscale As String = ""
            Public method As String = ""
            Public prodid As String = ""
            Public version As String = ""

            Public X_WR_RELCALID As String = Nothing
            Public X_WR_CALNAME As String = Nothing
            Public X_MICROSOFT_CDO_BUSYSTATUS As String = Nothing

            Public Sub New(type As String)
                Me.type = type
            End Sub
        End Class

        ''' <summary>
        ''' Result of the pseudo-component that wraps the whole file: the VCALENDAR objects found at
        ''' top level, and anything else found there.
        ''' </summary>
        Public Class container
            Public calendars As New List(Of vCal)
            Public other_children As New ArrayList
            Public Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' One VCALENDAR. events holds its VEVENTs except recurrence exceptions, which convertVcal
        ''' attaches to their recurring parents.
        ''' </summary>
        Public Class vCal
            Public prodid As String
            Public version As String
            Public calscale As String
            Public method As String
            Public wr_calname As String = Nothing
            Public wr_calid As String = Nothing

            Public events As New List(Of Cal.App)
            Public timezones As New List(Of vTZ)
            Public other_children As New ArrayList

            Public Sub New()
            End Sub
        End Class

        Public Class vAlarm
            Public action As String = Nothing
            Public trigger As iTrigger = Nothing
            Public duration As iDuration = Nothing
            Public repeat As String = Nothing
            Public attach As String = Nothing
            Public description As String = Nothing

            Public Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' A VTIMEZONE and the zone it resolves to. The constructor first looks the TZID up by
        ''' name; failing that, it matches the TZOFFSETTO minutes of the standard rule and of the
        ''' other rule against known zones; failing that, it uses the clock's zone. The file's TZID
        ''' is kept as the name in every case.
        ''' </summary>
        Public Class vTZ
            Public tzid As String
            Public lastMod As Cal.iDate
            Public tzurl As String
            Public TZRules As New List(Of vTZRule)

            Friend myTZ As Cal.myTimeZone

            Public Sub New(p As compProps)
                tzid = p.tzid
                tzurl = p.tzurl
                lastMod = p.last_modified


                Dim obj
                For Each obj In p.children
                    If TypeOf obj Is vTZRule Then
                        Me.TZRules.Add(obj)
                    End If
                Next

                Dim tz = Cal.myTimeZone.FindTZfromName(tzid)
                If tz Is Nothing Then
                    Dim standardBias = 0
                    Dim daylightBias = 0
                    Dim r As vTZRule
                    ' Any rule whose type isn't "standard" counts as daylight, and a later rule of
                    ' the same kind overwrites an earlier one. For example, TZOFFSETTO +0100
                    ' standard and +0200 daylight give biases of 60 and 120 minutes.
                    For Each r In Me.TZRules
                        If r.type = "standard" Then
                            standardBias = Convert.ToInt32(r.tzOffsetTo.TotalMinutes)
                        Else
                            daylightBias = Convert.ToInt32(r.tzOffsetTo.TotalMinutes)
                        End If
                    Next
                    tz = Cal.myTimeZone.FindTZfromBias(standardBias, daylightBias)
                End If
                If tz Is Nothing Then tz = ProntoLib.Clock.TimeZone
                myTZ = New Cal.myTimeZone(tzid, tz)
            End Sub

            Public Overrides Function ToString() As String
                Return tzid
            End Function

            ''' <summary>
            ''' Writes TZID and the rules only; lastMod and tzurl read from a file aren't written
            ''' back.
            ''' </summary>
            Public Sub writeCalStr(calStr As CalString)
                calStr.AppendLine("BEGIN:VTIMEZONE")
                calStr.AppendLine("TZID:" & tzid)
                For Each r As vTZRule In TZRules
                    r.writeCalStr(calStr)
                Next
                calStr.AppendLine("END:VTIMEZONE")
            End Sub
        End Class

        ''' <summary>
        ''' One STANDARD or DAYLIGHT block of a VTIMEZONE. dtstart is kept as local time and written
        ''' back as floating time; the offsets are parsed by readUTCOffset.
        ''' </summary>
        Public Class vTZRule
            Public type As String
            Public dtstart As DateTime
            Public tzOffsetFrom As TimeSpan
            Public tzOffsetTo As TimeSpan
            Public rrule As String
            Public rdate As String

            Public tzname As String
            Public comment As String

            Public Sub New(p As compProps)
                With Me
                    .type = p.type
                    .dtstart = p.dtstart.local()
                    .tzOffsetFrom = iCalendar.readUTCOffset(p.tzoffsetfrom)
                    .tzOffsetTo = iCalendar.readUTCOffset(p.tzoffsetto)
                    .rrule = p.rrule
                    .comment = p.comment
                    .rdate = p.rdate
                    .tzname = p.tzname
                End With
            End Sub

            Public Sub writeCalStr(calStr As CalString)
                calStr.AppendLine("BEGIN:" & Me.type.ToUpper)
                calStr.AppendLine("DTSTART:" & Cal.iDate.Date2CalStr(Me.dtstart, Cal.iDate.enDatType.dateTime, Cal.iDate.enTzType.floating))
                If Me.rrule <> "" Then calStr.AppendLine("RRULE:" & Me.rrule)
                If Me.rdate <> "" Then calStr.AppendLine("RDATE:" & Me.rdate)
                calStr.AppendLine("TZOFFSETFROM:" & tsToString(Me.tzOffsetFrom))
                calStr.AppendLine("TZOFFSETTO:" & tsToString(Me.tzOffsetTo))
                calStr.AppendLine("END:" & Me.type.ToUpper)
            End Sub
            ''' <summary>
            ''' Formats an offset as sign plus HHMM, using + for zero: minus five and a half hours
            ''' gives "-0530". Seconds are dropped.
            ''' </summary>
            Private Function tsToString(ts As TimeSpan) As String
                Dim ret As String
                If ts >= TimeSpan.Zero Then
                    ret = "+"
                Else
                    ret = "-"
                    ts = ts.Negate()
                End If
                ret = ret & ts.Hours.ToString("D2")
                ret = ret & ts.Minutes.ToString("D2")
                Return ret
            End Function
        End Class

        ''' <summary>
        ''' A parsed DURATION value; type stays invalid unless read accepts the whole text.
        ''' </summary>
        Public Class iDuration
            Enum enType
                dateTime
                invalid
            End Enum

            Public timespan As New TimeSpan()
            Public type As enType

            ''' <summary>
            ''' Reads a run of decimal digits starting at p and leaves p on the first non-digit. It
            ''' returns False, with result 0, if p is at the end or not on a digit.
            ''' </summary>
            Private Shared Function readInt(str As String, ByRef p As Integer, ByRef result As Integer) As Boolean
                result = 0
                If p >= str.Length Then Return False
                If Not Char.IsDigit(str(p)) Then Return False
                Do While p < str.Length AndAlso Char.IsDigit(str(p))
                    result = 10 * result + (AscW(str.Chars(p)) - AscW("0"c))
                    p = p + 1
                Loop
                Return True
            End Function

            ''' <summary>
            ''' Reads a DURATION value such as -PT15M, P1D or P1DT2H; other text gives type
            ''' invalid and a zero timespan.
            ''' </summary>
            Friend Shared Function read(value As String) As iDuration
                Dim ret As New iDuration()
                ret.type = enType.invalid
                Dim s As String = value.Trim.ToUpper
                Dim p As Integer = 0
                Dim n As Integer
                Dim ts As System.TimeSpan = System.TimeSpan.Zero
                ' A sign is allowed before P, and only a minus negates the result. For example,
                ' "-PT15M" reads 15 minutes and returns minus 15 minutes.
                Dim neg As Boolean = s.StartsWith("-")
                If s.StartsWith("-") OrElse s.StartsWith("+") Then p = 1
                If p >= s.Length OrElse s(p) <> "P"c Then Return ret
                p = p + 1
                ' The T separator is skipped wherever it appears, so M means minutes both before
                ' and after it, and there are no months. "P1DT2H" sums one day and two hours into
                ' 26 hours. A bare "P" is accepted as a zero duration.
                Do While p < s.Length
                    If s(p) = "T"c Then
                        p = p + 1
                        Continue Do
                    End If
                    ' A number that is the last character, with no unit letter after it, makes the
                    ' whole value invalid, as does an unknown unit letter.
                    If Not readInt(s, p, n) OrElse p >= s.Length Then Return ret
                    Select Case s(p)
                        Case "W"c : ts = ts.Add(System.TimeSpan.FromDays(7 * n))
                        Case "D"c : ts = ts.Add(System.TimeSpan.FromDays(n))
                        Case "H"c : ts = ts.Add(System.TimeSpan.FromHours(n))
                        Case "M"c : ts = ts.Add(System.TimeSpan.FromMinutes(n))
                        Case "S"c : ts = ts.Add(System.TimeSpan.FromSeconds(n))
                        Case Else : Return ret
                    End Select
                    p = p + 1
                Loop
                If neg Then ts = ts.Negate()
                ret.timespan = ts
                ret.type = enType.dateTime
                Return ret
            End Function
        End Class

        ''' <summary>
        ''' A VALARM trigger: either a duration relative to the start or end, or an absolute time,
        ''' as set by the VALUE and RELATED parameters.
        ''' </summary>
        Public Class iTrigger
            Public Enum enRelated
                relStart
                relEnd
            End Enum
            Public Enum enType
                dateTime
                duration
            End Enum

            Public type As enType
            Public related As enRelated
            Public dateTime As Cal.iDate = Nothing
            Public duration As iDuration = Nothing

            ''' <summary>
            ''' Defaults to a duration relative to the start; VALUE=DATE-TIME and RELATED=END change
            ''' that, with names and values compared case-insensitively. Other parameters are
            ''' ignored.
            ''' </summary>
            Friend Shared Function read(value As String, params As List(Of String)) As iTrigger
                Dim ret As New iTrigger()
                ret.type = enType.duration
                ret.related = enRelated.relStart

                Dim p As String
                Dim t As String
                Dim r As String
                For Each p In params
                    If p.ToLower.StartsWith("value=") Then
                        t = p.Substring(6).ToLower
                        If t = "date-time" Then
                            ret.type = enType.dateTime
                        End If
                    ElseIf p.ToLower.StartsWith("related=") Then
                        r = p.Substring(8).ToLower
                        If r = "end" Then
                            ret.related = enRelated.relEnd
                        End If
                    End If
                Next

                If ret.type = enType.duration Then
                    ret.duration = iDuration.read(value)
                Else
                    ret.dateTime = New Cal.iDate(value, Nothing, Cal.iDate.enDatType.dateTime)
                End If

                Return ret
            End Function

            ''' <summary>
            ''' Turns the trigger into minutes before App's start, using App's times, which must
            ''' already be set. A start-relative "-PT15M" gives 15. An end-relative "-PT15M" on a
            ''' one-hour event gives 15 - 60 = -45, meaning after the start. An absolute trigger
            ''' gives start minus trigger time. Convert.ToInt32 rounds to the nearest whole number.
            ''' </summary>
            Public Function getMinutesBeforeStart(App As Cal.App) As Integer
                Dim tsDiff As Double = 0.0
                If Me.type = enType.duration Then
                    If Me.related = enRelated.relStart Then
                        tsDiff = -Me.duration.timespan.TotalMinutes
                    Else
                        tsDiff = (-Me.duration.timespan - App.duration).TotalMinutes
                    End If
                Else
                    tsDiff = (App.start_ - Me.dateTime.local).TotalMinutes
                End If
                Return Convert.ToInt32(tsDiff)
            End Function
        End Class

        ''' <summary>
        ''' Collects output lines as UTF-8 bytes and folds any line longer than 75 bytes, as
        ''' iCalendar requires. The first piece holds up to 75 bytes; each continuation piece is a
        ''' space followed by up to 75 more. save ends every piece with CR LF, which produces the
        ''' fold.
        ''' </summary>
        Public Class CalString
            Private buf As List(Of Byte())
            Private en As System.Text.UTF8Encoding

            Public Sub New()
                buf = New List(Of Byte())
                en = New System.Text.UTF8Encoding
            End Sub
            Public Sub AppendLine(str As String)
                Dim data As Byte() = en.GetBytes(str)
                If data.Length <= 75 Then
                    buf.Add(data)
                Else
                    Dim p = 0
                    Dim en As Integer
                    Dim q As Byte()
                    Do While p < data.Length
                        ' For a 200-byte ASCII line the cuts fall at 75 and 150, giving pieces of
                        ' 75, 1+75 and 1+50 bytes.
                        en = p + 75
                        If en >= data.Length Then
                            en = data.Length
                        Else
                            ' Moves the cut back while it lands on a UTF-8 continuation byte (bit
                            ' pattern 10xxxxxx), so a multi-byte character is never split across
                            ' pieces.
                            Do While (data(en) And &HC0) = &H80
                                en = en - 1
                            Loop
                        End If
                        If p = 0 Then
                            ReDim q(en - p - 1)
                            Array.Copy(data, p, q, 0, en - p)
                        Else
                            ReDim q(en - p)
                            q.SetValue(Convert.ToByte(&H20), 0)
                            Array.Copy(data, p, q, 1, en - p)
                        End If
                        buf.Add(q)
                        p = en
                    Loop
                End If
            End Sub

            ''' <summary>
            ''' Writes the raw bytes with no byte order mark; FileMode.Create replaces an existing
            ''' file. The buffer is emptied only after a successful write, and any exception gives
            ''' False.
            ''' </summary>
            Public Function save(filename As String) As Boolean
                Try
                    Dim w As New System.IO.BinaryWriter(System.IO.File.Open(filename, IO.FileMode.Create))
                    Dim b As Byte()
                    For Each b In buf
                        w.Write(b)
                        w.Write(Convert.ToByte(Chr(13)))
                        w.Write(Convert.ToByte(Chr(10)))
                    Next
                    w.Close()
                    buf.Clear()
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Reads the file byte by byte into logical lines, treating it as UTF-8. A line break
        ''' followed by a space or tab is a fold: the CR, the LF and that one whitespace byte are
        ''' all dropped. Any other byte after a LF ends the line, and that byte starts the next one.
        ''' The FileStream is opened before the Try, so an open failure reaches
        ''' ReadAppointmentsFromFile, which returns 3; errors later are logged, and the lines read
        ''' so far are returned.
        ''' </summary>
        Private Shared Function readLines(fname As String) As List(Of String)
            Dim result As New List(Of String)()

            Dim fil As New System.IO.FileStream(fname, IO.FileMode.Open)
            Dim flength As Long = fil.Length
            Dim anz_gelesene_bytes As Long = 0
            Dim enc As System.Text.Encoding = System.Text.Encoding.Unicode
            Dim chContent_Buf As Byte()
            Dim buf_anz As Integer = 500
            ReDim chContent_Buf(buf_anz)
            Dim buf_count As Integer = 0
            fil.Seek(0, IO.SeekOrigin.Begin)
            Try

                Do While anz_gelesene_bytes < flength
                    anz_gelesene_bytes = anz_gelesene_bytes + 1
                    ' The buffer grows in steps of 500 bytes whenever the write index passes its
                    ' last slot.
                    If buf_count > buf_anz Then
                        buf_anz = buf_anz + 500
                        Array.Resize(chContent_Buf, buf_anz + 1)
                    End If
                    chContent_Buf(buf_count) = Convert.ToByte(fil.ReadByte())
                    If buf_count >= 1 AndAlso chContent_Buf(buf_count - 1) = 10 Then
                        If chContent_Buf(buf_count) = 32 Or chContent_Buf(buf_count) = 9 Then
                            ' wenn nach dem LF ein Whitespace kommt, ist in Wirklichkeit keine neue Zeile
                            If buf_count >= 2 AndAlso chContent_Buf(buf_count - 2) = 13 Then
                                ' Backing up over CR LF, or over LF alone, makes the next byte
                                ' overwrite the line break, so the folded pieces join with nothing
                                ' between them.
                                buf_count = buf_count - 2
                            Else
                                buf_count = buf_count - 1
                            End If

                        Else
                            Dim n As Integer
                            Dim newline2() As Byte

                            ' The line is cut just before CR LF or before a lone LF; n is the
                            ' number of bytes kept.
                            If buf_count >= 2 AndAlso chContent_Buf(buf_count - 2) = 13 Then
                                n = buf_count - 2
                            Else
                                n = buf_count - 1
                            End If
                            newline2 = System.Text.Encoding.Convert(System.Text.Encoding.UTF8, System.Text.Encoding.Unicode, chContent_Buf, 0, n)
                            Dim newline As String = enc.GetString(newline2, 0, newline2.Length)
                            ' Only the first line can start with a byte order mark, which shows up
                            ' as U+FEFF after decoding and is removed.
                            If result.Count = 0 Then newline = newline.TrimStart(ChrW(&HFEFF))
                            result.Add(newline)
                            chContent_Buf(0) = chContent_Buf(buf_count)
                            buf_count = 1
                        End If
                    Else

                        ' On the last byte of the file, a final CR LF or LF is left off the last
                        ' line; any other last byte is kept by counting it in.
                        If anz_gelesene_bytes >= flength Then
                            If buf_count >= 1 AndAlso chContent_Buf(buf_count - 1) = 13 AndAlso chContent_Buf(buf_count) = 10 Then
                                buf_count = buf_count - 1
                            ElseIf buf_count >= 0 AndAlso chContent_Buf(buf_count) = 10 Then
                                buf_count = buf_count - 0
                            Else
                                buf_count = buf_count + 1
                            End If
                            Dim newline2() As Byte
                            newline2 = System.Text.Encoding.Convert(System.Text.Encoding.UTF8, System.Text.Encoding.Unicode, chContent_Buf, 0, buf_count)
                            Dim newline As String = enc.GetString(newline2, 0, newline2.Length)
                            result.Add(newline)
                            Exit Do
                        End If
                        buf_count = buf_count + 1

                    End If


                Loop
            Catch ex As Exception
                Pronto.Tools.Logfile.write("Calendar: error when importing file '" & fname & "' (" & ex.ToString & ")")

            End Try

            fil.Close()
            Return result
        End Function

        ''' <summary>
        ''' Splits one unfolded line at the first colon outside double quotes into name, parameters
        ''' and value. It returns False for no colon, a colon at the start, an empty value, or a
        ''' semicolon at the start. A semicolon before the colon separates the parameters. The name
        ''' is lower-cased. For example, "SUMMARY;LANGUAGE=de:Text" gives "summary", ["LANGUAGE=de"]
        ''' and "Text".
        ''' </summary>
        Private Shared Function splitLine(line As String, ByRef name As String, ByRef parameters As List(Of String), ByRef value As String) As Boolean
            Dim i = findChar(line, ":"c)
            If i <= 0 Then Return False
            If i + 1 >= line.Length Then Return False
            value = line.Substring(i + 1)
            parameters.Clear()
            Dim p = findChar(line, ";"c)
            If p = 0 Then Return False
            If p < 0 OrElse p >= i Then
                name = line.Substring(0, i).ToLower
            Else
                name = line.Substring(0, p).ToLower
                splitParameters(line.Substring(p + 1, i - p - 1), parameters)
            End If
            Return True
        End Function
        ''' <summary>
        ''' Splits on semicolons outside quotes and keeps the quotes: A=1;B="x;y" gives two entries.
        ''' A trailing semicolon adds no empty entry.
        ''' </summary>
        Private Shared Sub splitParameters(parstring As String, ByRef parameters As List(Of String))
            Dim p = 0
            Dim i = 0
            Do While p < parstring.Length
                i = findChar(parstring, ";"c, p)
                If i < 0 Then i = parstring.Length
                parameters.Add(parstring.Substring(p, i - p))
                p = i + 1
            Loop
        End Sub
        ''' <summary>
        ''' Returns the first index of chr at or after start that isn't between double quotes, or
        ''' -1; each quote toggles the quoted state.
        ''' </summary>
        Private Shared Function findChar(str As String, chr As Char, Optional start As Integer = 0) As Integer
            Dim result As Integer = -1
            Dim insideQuotes As Boolean = False
            For i As Integer = start To str.Length - 1
                If str(i) = """"c Then
                    insideQuotes = Not insideQuotes
                ElseIf Not insideQuotes AndAlso str(i) = chr Then
                    result = i
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Parses a UTC offset such as "+0100" or "-0530". The first two digits are hours, the next
        ''' two minutes, the next two seconds, and further digits are ignored. Whitespace is
        ''' skipped; any other character makes the result zero. "-0530" gives minus 5 hours 30
        ''' minutes.
        ''' </summary>
        Private Shared Function readUTCOffset(value As String) As TimeSpan
            Dim hadPlus As Boolean = False
            Dim hadMinus As Boolean = False
            Dim c As Char
            Dim h = 0
            Dim m = 0
            Dim aVal = 48
            Dim s = 0
            Dim i = 1
            Dim state = 0

            value = value.Trim
            If value(0) = "-"c Then
                hadMinus = True
            ElseIf value(0) = "+"c Then
                hadPlus = True
            Else
                i = 0
            End If

            state = 0
            Do While i < value.Length
                c = value(i)
                i = i + 1
                If Char.IsNumber(c) Then
                    Select Case state
                        Case 0, 1
                            h = 10 * h + AscW(c) - aVal
                        Case 2, 3
                            m = 10 * m + AscW(c) - aVal
                        Case 4, 5
                            s = 10 * s + AscW(c) - aVal
                    End Select
                    state = state + 1
                ElseIf Char.IsWhiteSpace(c) Then
                Else
                    Return New TimeSpan(0)
                End If
            Loop
            Dim ret As New TimeSpan(h, m, s)
            If hadMinus Then ret = -ret
            Return ret
        End Function

        ''' <summary>
        ''' Picks the object type for a closed component by its lower-cased name. Unknown components
        ''' stay as compProps, so their parents file them under other_children.
        ''' </summary>
        Private Shared Function convert2object(p As compProps, ByRef inputLines As List(Of String)) As Object
            Dim obj As Object = Nothing
            Select Case p.type
                Case "vcalendar"
                    obj = convertVcal(p)
                Case "vevent"
                    obj = convertVevent(p, inputLines)
                Case "vtimezone"
                    obj = New vTZ(p)
                Case "daylight", "standard"
                    obj = New vTZRule(p)
                Case "valarm"
                    obj = convertValarm(p)
                Case "container"
                    obj = convertContainer(p)
                Case Else
                    obj = p
            End Select
            Return obj
        End Function
        Private Shared Function convertContainer(p As compProps) As container
            Dim result As New container()
            Dim o As Object
            For Each o In p.children
                If TypeOf o Is vCal Then
                    result.calendars.Add(CType(o, vCal))
                Else
                    result.other_children.Add(o)
                End If
            Next
            Return result
        End Function
        ''' <summary>
        ''' Copies the calendar properties and sorts its children into events, time zones and other
        ''' objects. Recurrence exceptions are collected apart and, after all children are in,
        ''' attached to every recurring event with the same UID. An exception may therefore come
        ''' before its parent in the file. An exception whose UID matches no recurring event ends up
        ''' in neither list.
        ''' </summary>
        Private Shared Function convertVcal(p As compProps) As vCal
            Dim result As vCal
            Dim nonrec As New List(Of Cal.App)

            Dim a As Cal.App
            Dim exc As Cal.App

            result = New vCal()
            With result
                .prodid = p.prodid
                .version = p.version
                .calscale = p.calscale
                .method = p.method
                .wr_calid = p.X_WR_RELCALID
                .wr_calname = p.X_WR_CALNAME

                Dim o As Object
                For Each o In p.children
                    If TypeOf o Is Cal.App Then
                        a = CType(o, Cal.App)
                        If a.AppType = Cal.enAppType.RecurrenceException Then
                            nonrec.Add(a)
                        Else
                            .events.Add(a)
                        End If
                    ElseIf TypeOf o Is vTZ Then
                        .timezones.Add(CType(o, vTZ))
                    Else
                        .other_children.Add(o)
                    End If
                Next
            End With

            For Each a In result.events
                If a.AppType <> Cal.enAppType.nonrecurring Then
                    For Each exc In nonrec
                        If exc.ID = a.ID Then
                            ' The exception is completed from the parent first, then linked both
                            ' ways.
                            copyMissingData(exc, a)
                            exc.Exc_parent = a
                            a.Rec.exceptions.Add(exc)
                        End If
                    Next
                End If
            Next
            Return result
        End Function
        ''' <summary>
        ''' Fills values the exception left unset from its parent. Strings count as unset when
        ''' Nothing, which getStringOrEmpty keeps for exceptions. BusyStatus Free and Sensitivity
        ''' Normal count as unset because they are what getBusyStatus and getSensitivity return for
        ''' an exception without information. So an exception explicitly marked free or public also
        ''' takes the parent's value.
        ''' </summary>
        Private Shared Sub copyMissingData(ByRef exc As Cal.App, ByRef parent As Cal.App)
            If exc.Body Is Nothing Then exc.Body = parent.Body
            If exc.Subject Is Nothing Then exc.Subject = parent.Subject
            If exc.BusyStatus = Cal.enBusyStatus.Free Then exc.BusyStatus = parent.BusyStatus
            If exc.Sensitivity = Cal.enSensitivity.Normal Then exc.Sensitivity = parent.Sensitivity
            If exc.Categories Is Nothing Then exc.Categories = parent.Categories
            If exc.lastModified = Nothing Then exc.lastModified = parent.lastModified
            If exc.Location Is Nothing Then exc.Location = parent.Location
        End Sub
        ''' <summary>
        ''' Joins the unfolded lines from iBegin to iEnd, both included, with CR LF; this is the
        ''' BEGIN to END source of one component.
        ''' </summary>
        Private Shared Function getIcalStr(ByRef InputLines As List(Of String), iBegin As Integer, iEnd As Integer) As String
            Dim ret = ""
            For i As Integer = iBegin To iEnd
                ret = ret & InputLines(i) & vbCrLf
            Next
            Return ret
        End Function
        ''' <summary>
        ''' Builds an appointment from a VEVENT. For an exception (one with RECURRENCE-ID), absent
        ''' text properties stay Nothing so copyMissingData can fill them from the parent. All-day
        ''' status follows from DTSTART being date-only. The recurrence kind comes from
        ''' RECURRENCE-ID, then RRULE. Reminders come from the AUDIO and DISPLAY alarms.
        ''' </summary>
        Private Shared Function convertVevent(p As compProps, ByRef inputLines As List(Of String)) As Cal.App
            Dim a As Cal.App
            Dim isExc As Boolean = Not p.recurrence_id Is Nothing
            a = New Cal.App(True)
            With a
                .iCalStr = getIcalStr(inputLines, p.srcBegin, p.srcEnd)
                .Subject = getStringOrEmpty(unescapeText(p.summary), isExc)
                .Location = getStringOrEmpty(unescapeText(p.location), isExc)
                .ID = p.uid
                .Categories = getStringOrEmpty(unescapeText(p.categories), isExc)
                Dim descr = p.description
                ' A trailing escaped newline (the two characters \ and n) is cut off as text
                ' before the value is unescaped.
                If Not descr Is Nothing AndAlso descr.EndsWith("\n") Then
                    descr = descr.Substring(0, descr.Length - 2).Trim()
                End If
                .Body = getStringOrEmpty(unescapeText(descr), isExc)
                .Sensitivity = getSensitivity(p.class_, isExc)
                .BusyStatus = getBusyStatus(p.transp, p.X_MICROSOFT_CDO_BUSYSTATUS, isExc)

                If p.last_modified IsNot Nothing Then .lastModified = p.last_modified.UTC

                ' For all-day events, DURATION wins over DTEND, and with neither the event lasts
                ' one day.
                If p.dtstart.datType = Cal.iDate.enDatType.dateOnly Then
                    .AllDayEvent = True
                    .iStart = p.dtstart.clone
                    If p.duration IsNot Nothing Then
                        .iEnd = .iStart.clone()
                        .iEnd.Add(p.duration.timespan)
                    ElseIf p.dtend IsNot Nothing Then
                        .iEnd = p.dtend.clone
                    Else
                        .iEnd = .iStart.clone()
                        .iEnd.AddDays(1)
                    End If
                Else
                    ' For timed events DTEND wins over DURATION; with neither the end equals
                    ' the start.
                    .AllDayEvent = False
                    .iStart = p.dtstart.clone
                    If p.dtend IsNot Nothing Then
                        .iEnd = p.dtend.clone
                    ElseIf p.duration IsNot Nothing Then
                        .iEnd = .iStart.clone()
                        .iEnd.Add(p.duration.timespan)
                    Else
                        .iEnd = .iStart.clone()
                    End If
                End If

                ' RECURRENCE-ID wins even if an RRULE is also present; Exc_refstart is the
                ' replaced occurrence in local time.
                If p.recurrence_id IsNot Nothing Then
                    .AppType = Cal.enAppType.RecurrenceException
                    .Exc_refstart = p.recurrence_id.local
                ElseIf p.rrule.Trim() = "" Then
                    .AppType = Cal.enAppType.nonrecurring
                Else
                    GetRecurrence(p, a)
                End If

                .ReminderSet = False
                .ReminderMinutesBeforeStart = 0
                ' Alarms are read after the start and end are set, because getMinutesBeforeStart
                ' needs them. The largest lead time among the alarms wins, and negative values
                ' (alarms after the start) count as 0. Alarms of 15 and 60 minutes give 60.
                If p.children.Count > 0 Then
                    Dim o As Object
                    For Each o In p.children
                        If TypeOf o Is vAlarm Then
                            Dim nextAlarm As vAlarm = CType(o, vAlarm)
                            If nextAlarm.action = "AUDIO" Or nextAlarm.action = "DISPLAY" Then
                                .ReminderSet = True
                                If nextAlarm.action = "AUDIO" Then .ReminderSound = True
                                If nextAlarm.attach IsNot Nothing Then .ReminderSoundFile = nextAlarm.attach
                                If nextAlarm.description IsNot Nothing Then .ReminderDescription = unescapeText(nextAlarm.description)

                                Dim tmp As Integer = nextAlarm.trigger.getMinutesBeforeStart(a)
                                If tmp < 0 Then tmp = 0
                                If tmp > .ReminderMinutesBeforeStart Then .ReminderMinutesBeforeStart = tmp
                            End If
                        End If
                    Next
                End If
            End With
            Return a
        End Function
        ''' <summary>
        ''' The busy-status X- property wins over TRANSP; unknown values of either give Busy.
        ''' </summary>
        Private Shared Function getBusyStatus(transp As String, x_MS_Busy As String, isExc As Boolean) As Cal.enBusyStatus
            Dim ret As Cal.enBusyStatus = Cal.enBusyStatus.Busy
            If x_MS_Busy IsNot Nothing Then
                Select Case x_MS_Busy.ToLower
                    Case "free" : ret = Cal.enBusyStatus.Free
                    Case "tentative" : ret = Cal.enBusyStatus.Tentative
                    Case "busy" : ret = Cal.enBusyStatus.Busy
                    Case "oof" : ret = Cal.enBusyStatus.OutOfOffice
                    Case Else : ret = Cal.enBusyStatus.Busy
                End Select
            ElseIf transp IsNot Nothing Then
                Select Case transp.ToLower
                    Case "transparent" : ret = Cal.enBusyStatus.Free
                    Case "opaque" : ret = Cal.enBusyStatus.Busy
                    Case Else : ret = Cal.enBusyStatus.Busy
                End Select
            ElseIf isExc Then
                ' no information at exception --> copy from parent
                ret = Cal.enBusyStatus.Free
            Else
                ret = Cal.enBusyStatus.Busy
            End If
            Return ret
        End Function
        ''' <summary>
        ''' PUBLIC maps to Normal and CONFIDENTIAL to Confidential; PRIVATE and any unknown class
        ''' map to Private. A missing CLASS gives Normal.
        ''' </summary>
        Private Shared Function getSensitivity(class_ As String, isExc As Boolean) As Cal.enSensitivity
            Dim ret = Cal.enSensitivity.Normal
            If class_ Is Nothing Then
                If isExc Then
                    Return Cal.enSensitivity.Normal ' no information at exception --> copy from parent
                Else
                    Return Cal.enSensitivity.Normal
                End If
            End If
            Select Case class_.ToLower
                Case "public" : ret = Cal.enSensitivity.Normal
                Case "private" : ret = Cal.enSensitivity.Private
                Case "confidential" : ret = Cal.enSensitivity.Confidential
                Case Else : ret = Cal.enSensitivity.Private
            End Select
            Return ret
        End Function
        ''' <summary>
        ''' Turns Nothing into an empty string except for exceptions, where Nothing marks a value to
        ''' be copied from the parent.
        ''' </summary>
        Private Shared Function getStringOrEmpty(src As String, isExc As Boolean) As String
            Dim ret As String = Nothing
            If src Is Nothing And Not isExc Then
                ret = ""
            Else
                ret = src
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Only action, trigger, description and attach are used later for reminders; duration and
        ''' repeat are carried but not applied.
        ''' </summary>
        Private Shared Function convertValarm(p As compProps) As vAlarm
            Dim result As New vAlarm()
            With result
                .trigger = p.trigger
                .action = p.action
                .description = p.description
                .attach = p.attach
                .duration = p.duration
                .repeat = p.repeat
            End With
            Return result
        End Function
        ''' <summary>
        ''' Maps an RRULE onto app's recurrence settings. FREQ picks the kind, with MONTHLY and
        ''' YEARLY split by whether BYMONTHDAY is present. Any other frequency marks app UNSUPPORTED
        ''' and leaves it without a new Rec. Then the per-kind fields are read with defaults, the
        ''' end comes from UNTIL or COUNT, and each EXDATE becomes a deleted exception.
        ''' </summary>
        Private Shared Sub GetRecurrence(p As compProps, ByRef app As Cal.App)
            Dim count_ As Integer
            Dim until_ As Cal.iDate
            Dim tmp As Cal.iDate
            Dim a As Cal.App

            Select Case GetParam(p.rrule, "FREQ")
                Case "DAILY" : app.AppType = Cal.enAppType.Daily
                Case "WEEKLY" : app.AppType = Cal.enAppType.Weekly
                Case "MONTHLY"
                    If GetParam(p.rrule, "BYMONTHDAY") <> "" Then
                        app.AppType = Cal.enAppType.Monthly
                    Else
                        app.AppType = Cal.enAppType.MonthByNumber
                    End If
                Case "YEARLY"
                    If GetParam(p.rrule, "BYMONTHDAY") <> "" Then
                        app.AppType = Cal.enAppType.Yearly
                    Else
                        app.AppType = Cal.enAppType.YearByNumber
                    End If
                Case Else
                    app.AppType = Cal.enAppType.UNSUPPORTED
            End Select
            If app.AppType = Cal.enAppType.UNSUPPORTED Then Return

            app.Rec = New Cal.Rec
            app.SetDefaultRecValues(app.start_, False)
            Select Case app.AppType
                Case Cal.enAppType.Daily
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                Case Cal.enAppType.Weekly
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                    ' Without BYDAY, a weekly rule repeats on the weekday of DTSTART; BYDAY=MO,WE
                    ' gives Monday or Wednesday.
                    app.Rec.DaysOfWeek = GetDOWParam(p.rrule, "BYDAY", Cal.GetDayOfWeekMask(p.dtstart.local()))
                    ' The week start matters only for multi-week intervals with set days, so WKST
                    ' is read just then, with Monday as the default.
                    If app.Rec.Interval > 1 AndAlso app.Rec.DaysOfWeek <> Cal.enDaysOfWeek.none Then
                        app.Rec.WeekStartsWith = Cal.GetSystemDayOfWeek(GetDOWParam(p.rrule, "WKST", Cal.enDaysOfWeek.Monday))
                    End If
                Case Cal.enAppType.Monthly
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                    app.Rec.DayOfMonth = GetIntParam(p.rrule, "BYMONTHDAY", 0)
                Case Cal.enAppType.MonthByNumber
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                    app.Rec.DaysOfWeek = GetDOWParam(p.rrule, "BYDAY", Cal.GetDayOfWeekMask(p.dtstart.local()))
                    ' BYSETPOS sets the instance; without it a position inside BYDAY, as in
                    ' 2TU, is used. GetDOWParam takes the day alone.
                    app.Rec.Instance = GetInstanceParam(p.rrule, 0)
                    If app.Rec.Instance = 0 Then
                        app.Rec.Instance = GetBydayInstance(p.rrule, 0)
                    End If
                Case Cal.enAppType.Yearly
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                    ' A yearly rule without BYMONTH or BYMONTHDAY defaults to month 1 and day 1,
                    ' not to the start date.
                    app.Rec.MonthOfYear = GetIntParam(p.rrule, "BYMONTH", 1)
                    app.Rec.DayOfMonth = GetIntParam(p.rrule, "BYMONTHDAY", 1)
                Case Cal.enAppType.YearByNumber
                    app.Rec.Interval = GetIntParam(p.rrule, "INTERVAL", 1)
                    app.Rec.MonthOfYear = GetIntParam(p.rrule, "BYMONTH", 1)
                    app.Rec.DaysOfWeek = GetDOWParam(p.rrule, "BYDAY", Cal.GetDayOfWeekMask(p.dtstart.local()))
                    app.Rec.Instance = GetInstanceParam(p.rrule, 0)
                    If app.Rec.Instance = 0 Then
                        app.Rec.Instance = GetBydayInstance(p.rrule, 0)
                    End If
            End Select

            ' UNTIL wins over COUNT; with neither, the pattern has no end.
            until_ = GetDateParam(p.rrule, "UNTIL")
            count_ = GetIntParam(p.rrule, "COUNT", 0)
            If until_ IsNot Nothing Then
                app.SetEndDate(until_.local)
            ElseIf count_ <> 0 Then
                app.SetEndDate(count_)
            Else
                app.Rec.PatternEnd = DateTime.MaxValue
            End If

            ' Beginnen der ExcDates als delete-exc:
            If p.exdate IsNot Nothing Then
                ' Each excluded date becomes a deleted exception, keyed by its local time, in the
                ' same list the XML reader fills.
                For Each tmp In p.exdate
                    a = New Cal.App(True)
                    a.AppType = Cal.enAppType.RecurrenceException
                    a.Exc_parent = app
                    a.Exc_delete = True
                    a.Exc_refstart = tmp.local()
                    app.Rec.exceptions.Add(a)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Finds "par=" anywhere in the rule, case-sensitively, and returns the text up to the next
        ''' unquoted semicolon, or "" if the key is absent. The "=" keeps BYMONTH from matching
        ''' BYMONTHDAY. In "FREQ=WEEKLY;INTERVAL=2", INTERVAL gives "2".
        ''' </summary>
        Private Shared Function GetParam(str As String, par As String) As String
            Dim p = str.IndexOf(par & "=")
            If p < 0 Then Return ""
            p = p + par.Length + 1
            Dim q = findChar(str, ";"c, p)
            If q < 0 Then q = str.Length
            Return str.Substring(p, q - p)
        End Function
        ''' <summary>
        ''' A missing key gives "", which Convert.ToInt32 rejects, so def is returned, as it is for
        ''' any other non-number.
        ''' </summary>
        Private Shared Function GetIntParam(str As String, par As String, def As Integer) As Integer
            Dim tmp As String = GetParam(str, par)
            Try
                Return Convert.ToInt32(tmp)
            Catch ex As Exception
                Return def
            End Try
        End Function
        ''' <summary>
        ''' BYSETPOS=-1 (the last one) maps to 5; 1 to 4 are kept; other values or text give def.
        ''' </summary>
        Private Shared Function GetInstanceParam(str As String, def As Integer) As Integer
            Dim tmp As String = GetParam(str, "BYSETPOS")
            If tmp = "" Then Return def
            Try
                Dim instance = Convert.ToInt32(tmp)
                If instance = -1 Then
                    Return 5
                ElseIf instance >= 1 And instance <= 4 Then
                    Return instance
                Else
                    Return def
                End If
            Catch ex As Exception
                Return def
            End Try
        End Function
        ''' <summary>
        ''' Position prefix of the first BYDAY entry, as in 2TU: -1 becomes 5, 1 to 4 are
        ''' kept; anything else gives def.
        ''' </summary>
        Private Shared Function GetBydayInstance(str As String, def As Integer) As Integer
            Dim tmp As String = GetParam(str, "BYDAY")
            Dim i = 0
            ' The leading sign and digits of the BYDAY text are taken: "-1FR" gives 5, "2TU" gives
            ' 2, and "MO,WE" has no prefix and gives def.
            Do While i < tmp.Length AndAlso (Char.IsDigit(tmp(i)) OrElse tmp(i) = "-"c OrElse tmp(i) = "+"c)
                i = i + 1
            Loop
            Dim n As Integer
            If i = 0 OrElse Not Integer.TryParse(tmp.Substring(0, i), n) Then Return def
            If n = -1 Then Return 5
            If n >= 1 And n <= 4 Then Return n
            Return def
        End Function
        ''' <summary>
        ''' Turns \\, \;, \, and \n or \N in a text value into their characters; Nothing stays
        ''' Nothing.
        ''' </summary>
        Private Shared Function unescapeText(src As String) As String
            If src Is Nothing Then Return Nothing
            Dim sb As New System.Text.StringBuilder
            Dim i = 0
            Do While i < src.Length
                ' A backslash as the last character has nothing to escape and is kept as is.
                If src(i) = "\"c AndAlso i + 1 < src.Length Then
                    Dim c = src(i + 1)
                    If c = "n"c OrElse c = "N"c Then
                        sb.Append(vbCrLf)
                    Else
                        sb.Append(c)
                    End If
                    i = i + 2
                Else
                    sb.Append(src(i))
                    i = i + 1
                End If
            Loop
            Return sb.ToString
        End Function
        ''' <summary>
        ''' UNTIL is read without parameters, so its zone comes only from the value text itself.
        ''' </summary>
        Private Shared Function GetDateParam(str As String, par As String) As Cal.iDate
            Dim tmp As String = GetParam(str, par)
            If tmp = "" Then Return Nothing
            Return New Cal.iDate(tmp, Nothing, Cal.iDate.enDatType.dateTime)
        End Function
        ''' <summary>
        ''' Looks for each two-letter day code anywhere in the value, so position prefixes are
        ''' ignored: "2TU" gives Tuesday and "MO,WE,FR" gives three days. Without the key, def is
        ''' returned.
        ''' </summary>
        Private Shared Function GetDOWParam(str As String, par As String, def As Cal.enDaysOfWeek) As Cal.enDaysOfWeek
            Dim tmp As String = GetParam(str, par)
            If tmp = "" Then Return def
            Dim ret As Cal.enDaysOfWeek = Cal.enDaysOfWeek.none
            If tmp.IndexOf("SU") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Sunday
            If tmp.IndexOf("MO") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Monday
            If tmp.IndexOf("TU") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Tuesday
            If tmp.IndexOf("WE") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Wednesday
            If tmp.IndexOf("TH") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Thursday
            If tmp.IndexOf("FR") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Friday
            If tmp.IndexOf("SA") >= 0 Then ret = ret Or Cal.enDaysOfWeek.Saturday
            Return ret
        End Function

        ''' <summary>
        ''' Returns 1 if the file is missing and 3 if reading or parsing fails, else 0. All three
        ''' lists are cleared first. Each BEGIN pushes the current component and opens a new one.
        ''' Each END converts the open component and adds it to the one popped back off the stack.
        ''' Properties seen outside any BEGIN are ignored, and lines splitLine rejects are skipped.
        ''' </summary>
        Public Shared Function ReadAppointmentsFromFile(fullname As String, ByRef TimeZones As List(Of Cal.myTimeZone), Apps As System.Collections.Generic.List(Of Cal.App), ByRef RApps As System.Collections.Generic.List(Of Cal.App)) As Integer
            Apps.Clear()
            RApps.Clear()
            TimeZones.Clear()
            Dim lnr As String
            Dim lnr_num As Integer
            Dim cur_level As String
            Dim InputLines As List(Of String) = Nothing
            Dim innerValue As String
            Dim innerName As String
            Dim innerParams As New List(Of String)
            Dim cur_comp As compProps
            Dim cmp_stack As New List(Of compProps)
            Dim container As compProps

            If Not System.IO.File.Exists(fullname) Then Return 1
            Try
                InputLines = readLines(fullname)
            Catch ex As Exception
                Return 3
            End Try

            cur_level = ""
            lnr_num = -1
            innerName = ""
            innerValue = ""
            innerParams.Clear()
            cmp_stack.Clear()
            container = New compProps("container")

            Try
                For Each lnr In InputLines
                    ' lnr_num counts every line, including skipped ones, so srcBegin and srcEnd
                    ' index InputLines directly for getIcalStr.
                    lnr_num = lnr_num + 1
                    If Not splitLine(lnr, innerName, innerParams, innerValue) Then
                    ElseIf innerName = "begin" Then
                        If container IsNot Nothing Then cmp_stack.Add(container)
                        container = New compProps(innerValue.ToLower)
                        container.srcBegin = lnr_num
                        cur_level = cur_level + "/" + innerValue.ToLower
                    ElseIf container.type = "container" Then
                    ElseIf innerName = "end" Then
                        container.srcEnd = lnr_num
                        cur_comp = cmp_stack(cmp_stack.Count - 1)
                        cmp_stack.RemoveAt(cmp_stack.Count - 1)
                        ' The finished component is converted as soon as it closes, so its
                        ' children are already objects, such as vAlarm or vTZRule, when its parent
                        ' is converted.
                        cur_comp.children.Add(convert2object(container, InputLines))
                        container = cur_comp

                        ' cur_level tracks the open path, such as /vcalendar/vevent; an END that
                        ' doesn't match the innermost open name leaves the path unchanged.
                        If cur_level.EndsWith("/" + innerValue.ToLower) Then
                            cur_level = cur_level.Substring(0, cur_level.Length - (innerValue.Length + 1))
                        Else
                            System.Diagnostics.Debugger.Break()
                        End If
                    Else
                        If innerName = "attach" Then
                            container.attach = innerValue
                        ElseIf innerName = "categories" Then
                            container.categories = innerValue
                        ElseIf innerName = "class" Then
                            container.class_ = innerValue
                        ElseIf innerName = "comment" Then
                            container.comment = innerValue
                        ElseIf innerName = "description" Then
                            container.description = innerValue
                        ElseIf innerName = "geo" Then
                            container.geo = innerValue
                        ElseIf innerName = "location" Then
                            container.location = innerValue
                        ElseIf innerName = "percent-complete" Then
                            container.percent_complete = innerValue
                        ElseIf innerName = "priority" Then
                            container.priority = innerValue
                        ElseIf innerName = "resources" Then
                            container.resources = innerValue
                        ElseIf innerName = "status" Then
                            container.status = innerValue
                        ElseIf innerName = "summary" Then
                            container.summary = innerValue

                        ElseIf innerName = "completed" Then
                            container.completed = innerValue
                        ElseIf innerName = "dtend" Then
                            ' Date-valued properties get the line's parameters, so a TZID
                            ' parameter can apply to them.
                            container.dtend = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "due" Then
                            container.due = innerValue
                        ElseIf innerName = "dtstart" Then
                            container.dtstart = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "duration" Then
                            container.duration = iDuration.read(innerValue)
                        ElseIf innerName = "freebusy" Then
                            container.freebusy = innerValue
                        ElseIf innerName = "transp" Then
                            container.transp = innerValue

                        ElseIf innerName = "tzid" Then
                            container.tzid = innerValue
                        ElseIf innerName = "tzname" Then
                            container.tzname = innerValue
                        ElseIf innerName = "tzoffsetfrom" Then
                            container.tzoffsetfrom = innerValue
                        ElseIf innerName = "tzoffsetto" Then
                            container.tzoffsetto = innerValue
                        ElseIf innerName = "tzurl" Then
                            container.tzurl = innerValue

                        ElseIf innerName = "attendee" Then
                            container.attendee = innerValue
                        ElseIf innerName = "contact" Then
                            container.contact = innerValue
                        ElseIf innerName = "organizer" Then
                            container.organizer = innerValue
                        ElseIf innerName = "recurrence-id" Then
                            container.recurrence_id = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "related-to" Then
                            container.related_to = innerValue
                        ElseIf innerName = "url" Then
                            container.url = innerValue
                        ElseIf innerName = "uid" Then
                            container.uid = innerValue

                        ElseIf innerName = "exdate" Then
                            container.exdate = Cal.iDate.readList(innerValue, innerParams)
                        ElseIf innerName = "rdate" Then
                            container.rdate = innerValue
                        ElseIf innerName = "rrule" Then
                            container.rrule = innerValue

                        ElseIf innerName = "action" Then
                            container.action = innerValue
                        ElseIf innerName = "repeat" Then
                            container.repeat = innerValue
                        ElseIf innerName = "trigger" Then
                            container.trigger = iTrigger.read(innerValue, innerParams)

                        ElseIf innerName = "created" Then
                            container.created = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "dtstamp" Then
                            container.dtstamp = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "last-modified" Then
                            container.last_modified = New Cal.iDate(innerValue, innerParams, Cal.iDate.enDatType.dateTime)
                        ElseIf innerName = "sequence" Then
                            container.sequence = innerValue
                        ElseIf innerName = "request-status" Then
                            container.request_status = innerValue

                        ElseIf innerName = "prodid" Then
                            container.prodid = innerValue
                        ElseIf innerName = "version" Then
                            container.version = innerValue
                        ElseIf innerName = "calscale" Then
                            container.calscale = innerValue
                        ElseIf innerName = "method" Then
                            container.method = innerValue

                        ElseIf innerName = "x-wr-calname" Then
                            container.X_WR_CALNAME = innerValue
                        ElseIf innerName = "x-wr-relcalid" Then
                            container.X_WR_RELCALID = innerValue

                        ElseIf innerName = "x-microsoft-cdo-busystatus" Then
                            container.X_MICROSOFT_CDO_BUSYSTATUS = innerValue

                        ElseIf innerName.StartsWith("x-") Then
                            ' unknown property
                            innerName = innerName

                        Else
                            ' unknown property
                            innerName = innerName
                        End If
                    End If
                Next
                ' The root is converted last; if it doesn't become a container, the result is 3.
                ' Zones from every calendar are collected, and events are split by type.
                Dim dd = convert2object(container, InputLines)
                If TypeOf dd Is container Then
                    Dim cont As container = CType(dd, container)
                    Dim calendar As vCal
                    Dim app As Cal.App
                    For Each calendar In cont.calendars
                        For Each ztz In calendar.timezones
                            TimeZones.Add(ztz.myTZ)
                        Next

                        For Each app In calendar.events
                            ' jetzt die App je nach type einsortieren
                            If app.AppType = Cal.enAppType.nonrecurring Then
                                Apps.Add(app)
                            Else
                                RApps.Add(app)
                            End If
                        Next
                    Next
                Else
                    Return 3
                End If
            Catch ex As Exception
                Return 3
            End Try

            Return 0
        End Function

        ''' <summary>
        ''' Writes one VCALENDAR: header lines, every zone in Cal.MyTimezones, then the
        ''' appointments. All of them share one DTSTAMP, taken once from the clock in UTC. Each
        ''' recurring appointment is followed by its non-deleted exceptions as separate events;
        ''' deleted ones aren't written as events here.
        ''' </summary>
        Public Shared Function WriteToFile(ByVal Apps As List(Of Cal.App), ByVal RApps As List(Of Cal.App), filename As String) As Boolean
            Dim a As Cal.App
            Dim stamp As String
            Dim now_ As Cal.iDate
            Dim ret As Boolean = False
            Dim calStr As New CalString()

            calStr.AppendLine("BEGIN:VCALENDAR")
            calStr.AppendLine("PRODID:-//Example Software//PRONTO_4.0")
            calStr.AppendLine("VERSION:2.0")
            calStr.AppendLine("METHOD:PUBLISH")

            For Each tz As Cal.myTimeZone In Cal.MyTimezones
                tz.ToICal(calStr)
            Next

            now_ = New Cal.iDate(Clock.LocalTime.ToUniversalTime(), Cal.iDate.enDatType.dateTime, Cal.iDate.enTzType.utc, Nothing, Nothing)
            stamp = now_.ToICal("DTSTAMP", Nothing)

            For Each a In Apps
                a.ToICal(calStr, stamp)
            Next

            For Each a In RApps
                a.ToICal(calStr, stamp)
                For Each exc As Cal.App In a.Rec.exceptions
                    If Not exc.Exc_delete Then
                        exc.ToICal(calStr, stamp)
                    End If
                Next
            Next

            calStr.AppendLine("END:VCALENDAR")
            ret = calStr.save(filename)
            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Loads the protocol-buffers file. If RApps is Nothing, every appointment goes into Apps.
    ''' Otherwise recurring entries found among the stored Apps are moved to RApps, and the stored
    ''' RApps are added there too. Returns 1 if the file is missing, 3 if deserializing throws, else
    ''' 0. The file is opened outside the Try, so an open failure reaches the caller.
    ''' </summary>
    Public Class bin
        Public Shared Function read(filename As String, ByRef TimeZones As List(Of Cal.myTimeZone), ByRef Apps As List(Of Cal.App), ByRef RApps As List(Of Cal.App)) As Integer
            TimeZones.Clear()
            Apps.Clear()
            If RApps IsNot Nothing Then
                RApps.Clear()
            End If
            If Not System.IO.File.Exists(filename) Then Return 1
            Dim errCode As Integer = 3
            Dim fs = System.IO.File.Open(filename, IO.FileMode.Open)

            Dim data As clsData = Nothing
            Try
                data = Serializer.Deserialize(Of clsData)(fs)
                If data.MyTimezones IsNot Nothing Then TimeZones.AddRange(data.MyTimezones)
                If RApps Is Nothing Then
                    If data.Apps IsNot Nothing Then Apps.AddRange(data.Apps)
                    If data.RApps IsNot Nothing AndAlso data.RApps.Count > 0 Then
                        Apps.AddRange(data.RApps)
                    End If
                Else
                    Dim a As Cal.App
                    If data.Apps IsNot Nothing Then
                        For Each a In data.Apps
                            If a.IsRecurring Then
                                RApps.Add(a)
                            Else
                                Apps.Add(a)
                            End If
                        Next
                    End If
                    If data.RApps IsNot Nothing AndAlso data.RApps.Count > 0 Then
                        RApps.AddRange(data.RApps)
                    End If
                End If
                ' Reached only if deserializing and filling the lists finished without an
                ' exception; otherwise errCode stays 3, and the lists may be partly filled.
                errCode = 0
            Catch ex As Exception
                ex = ex
            End Try
            fs.Close()
            Return errCode
        End Function
        ''' <summary>
        ''' Stores Cal.MyTimezones and both lists in one clsData, creating the target folder if
        ''' needed. FileMode.Create replaces an existing file. Returns True only if serializing
        ''' succeeded.
        ''' </summary>
        Public Shared Function write(filename As String, Apps As List(Of Cal.App), RApps As List(Of Cal.App)) As Boolean
            Dim ok As Boolean = False
            Dim data As clsData

            Try
                data = New clsData
                data.MyTimezones = Cal.MyTimezones
                data.Apps = Apps
                data.RApps = RApps

                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(filename)) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(filename))
                End If
                Dim fs = IO.File.Open(filename, IO.FileMode.Create)

                Try
                    Serializer.Serialize(Of clsData)(fs, data)
                    ok = True
                Catch ex As Exception

                End Try
                fs.Close()

            Catch ex As Exception

            End Try

            Return ok
        End Function

        ''' <summary>
        ''' The ProtoMember numbers 1 to 3 are the field tags stored in the file; changing them
        ''' would stop existing files from loading into these fields.
        ''' </summary>
        <ProtoContract()> _
        Private Class clsData
            <ProtoMember(1)>
            Public MyTimezones As List(Of Cal.myTimeZone)
            <ProtoMember(2)>
            Public Apps As List(Of Cal.App)
            <ProtoMember(3)>
            Public RApps As List(Of Cal.App)
        End Class
    End Class
End Class
