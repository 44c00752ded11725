' Backs up, restores and clears the device's Pocket Outlook appointments, contacts and notes, and
' converts appointments to and from an XML file. The Async entry points hand a worker method to a
' status box together with SaveOrLoadOrDel_IsDone as its done test. The worker, and every item
' event raised by the shared session, calls SetBusy, and the job counts as finished once 800 ms
' pass with no further call. StreamAppointments writes appointments as XML and reads them back
' into MyApp objects, which SaveToPOOM turns into new appointments. The helpers in the "Very
' Intrusive" region convert appointment bodies between plain text and a minimal RTF byte form.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Text
Imports System.Threading
Imports System.IO
Imports InTheHand.WindowsMobile.PocketOutlook
Imports ProntoLib
Imports System.Windows.Forms


Namespace Applications
''' <summary>
''' Every member is Shared, so all jobs share one busy flag, one stored save callback and one last
''' error.
''' </summary>
Public Class Outlook
    ''' <summary>
    ''' a global OutlookSession
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OutlookSession() As OutlookSession
        Get
            ' The session is created on first read, and OnItemChanged is attached to the add,
            ' change and delete events of both appointments and contacts. This happens only while
            ' the field is Nothing, so each handler is attached once. Any later edit then clears
            ' OriginalState and extends the busy window.
            If (MyOutlookObj Is Nothing) Then
                MyOutlookObj = New OutlookSession
                AddHandler MyOutlookObj.Appointments.Items.ItemChanged, AddressOf OnItemChanged
                AddHandler MyOutlookObj.Appointments.Items.ItemAdded, AddressOf OnItemChanged
                AddHandler MyOutlookObj.Appointments.Items.ItemDeleted, AddressOf OnItemChanged
                AddHandler MyOutlookObj.Contacts.Items.ItemChanged, AddressOf OnItemChanged
                AddHandler MyOutlookObj.Contacts.Items.ItemAdded, AddressOf OnItemChanged
                AddHandler MyOutlookObj.Contacts.Items.ItemDeleted, AddressOf OnItemChanged
            End If

            Return MyOutlookObj
        End Get
    End Property
    ''' <summary>
    ''' Stays Nothing until the OutlookSession property is first read.
    ''' </summary>
    Private Shared MyOutlookObj As OutlookSession

	''' <summary>
	''' Counts appointments plus contacts only, so a store that holds nothing but notes counts as 0
	''' and is treated as empty by the save and delete entry points.
	''' </summary>
	Friend Shared Function itemCount() As Integer
		Dim cnt As Integer = OutlookSession.Appointments.Items.Count
		cnt += OutlookSession.Contacts.Items.Count
		Return cnt
	End Function

	''' <summary>
	''' Stops ActiveSync first and then removes the P1 and P2 partner subkeys. It is called before
	''' every restore and delete job.
	''' </summary>
	Public Shared Sub DeletePartnership()
		Utilities.StopActiveSync()
		Pronto.Tools.Registry.DeleteSubKey("SOFTWARE\Microsoft\Windows CE Services\Partners", "P1")
		Pronto.Tools.Registry.DeleteSubKey("SOFTWARE\Microsoft\Windows CE Services\Partners", "P2")
	End Sub
#Region "statics"
	''' <summary>
	''' True means the data matches the last save to the preferred backup path. OnItemChanged sets
	''' it to False, and SaveToDatabaseFile sets it back to True only when the save target equals
	''' that path.
	''' </summary>
	Friend Shared OriginalState As Boolean = True
#End Region


#Region "AsyncLoad/AsyncSave"
	''' <summary>
	''' The Delegate called by Load/Save Operations, when all is done
	''' </summary>
	''' <remarks></remarks>
	Friend Delegate Sub fnLoadOrSaveCallback(ByVal result As System.Windows.Forms.DialogResult, ByVal err As Outlook.enError)
	''' <summary>
	''' Raised when many appointments were changed at once (restoring or deleting)
	''' </summary>
	''' <remarks></remarks>
	Public Shared Event ManyAppointmentsChanged()
	''' <summary>
	''' Reported to the caller through fnLoadOrSaveCallback. Only SaveToDatabaseFile sets values
	''' other than NoError, so load and delete jobs never report an error here.
	''' </summary>
	Friend Enum enError
		NoError
		SaveError_AppointmentsToXML
		SaveError_AppointmentsToDB
		SaveError_ContactsToDB
	End Enum
	''' <summary>
	''' The Delegate that was given Us by the caller
	''' </summary>
	''' <remarks></remarks>
	Private Shared LoadOrSaveCallback As fnLoadOrSaveCallback = Nothing
	''' <summary>
	''' the Last Error that occured during Save/Load
	''' </summary>
	''' <remarks></remarks>
	Private Shared LoadOrSaveError As Outlook.enError = Outlook.enError.NoError
	''' <summary>
	''' to raise the sensitivity for unknown reasons we get the callback
	''' as soon as we wanted to do anything in it, so we will ignore them
	''' DO NOT EAT THE CALLBACK TWICE !
	''' </summary>
	''' <remarks></remarks>
	Private Shared busy As Boolean = False

	''' <summary>
	''' Load our databases from a Database file
	''' </summary>
	''' <param name="fullname">the name of the databasefile</param>
	''' <returns>True if the databasefile is found</returns>
	''' <remarks></remarks>
	Friend Shared Function SyncLoadFromFile(ByVal fullname As String) As Boolean
		' Synchronous variant: it runs the same restore steps as LoadFromDatabaseFile on the
		' caller's thread, with no status box, busy tracking or beep. When the file is missing it
		' returns False and changes nothing.
		If File.Exists(fullname) Then
			DeletePartnership()
			RestoreAppointments(fullname)
			Globals.Util.RestoreDatabaseByID(ProntoLib.Utilities.DBID.DB_Contacts, fullname)
			Globals.Util.RestoreDatabaseByID(ProntoLib.Utilities.DBID.DB_POutlookNotes, fullname)
			Return True
		End If
		Return False
	End Function
	''' <summary>
	''' Load our Programm from a Database file
	''' </summary>
	''' <param name="BrlMsg"></param>
	''' <param name="SpeechMsg"></param>
	''' <param name="fnCallback">the function to call as this function is ready</param>
	''' <param name="fullname">Name of the Databasefile</param>
	''' <returns>True if Loading could be started</returns>
	''' <remarks></remarks>
	Friend Shared Function AsyncLoadFromFile(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByRef fnCallback As Pronto.StandardDialogs.StatusBox.fnStatusBoxDone, ByVal fullname As String) As Boolean
		' When the file is missing it returns False before anything is deleted. Otherwise the
		' partnership is removed before the status box starts, so it is gone even if the restore
		' later fails. The caller's callback goes straight to the status box and receives no
		' enError.
		If File.Exists(fullname) Then
			DeletePartnership()
			Pronto.StandardDialogs.StatusBox.Show( _
									BrlMsg, SpeechMsg, _
									New StandardDialogs.StatusBox.fnDoWork(AddressOf LoadFromDatabaseFile), _
									fullname, _
									New StandardDialogs.StatusBox.fnStatusBox_WorkDone(AddressOf SaveOrLoadOrDel_IsDone), _
									fnCallback, _
									3000, _
									0, _
									500)
			Return True
		End If
		Return False
	End Function
	''' <summary>
	''' Save our Data to Databasefile
	''' </summary>
	''' <param name="BrlMsg"></param>
	''' <param name="SpeechMsg"></param>
	''' <param name="fnCallback">the function to call when job is done</param>
	''' <param name="fullname">Name of the database file</param>
	''' <returns>Success: 0
	''' Error : 1, nothing to save
	''' Error : 2, databasefile can not be written
	'''</returns>
	''' <remarks></remarks>
	Friend Shared Function AsyncSaveToFile(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByRef fnCallback As fnLoadOrSaveCallback, ByVal fullname As String, ByVal IsAutoSave As Boolean) As Integer
		' Return codes trace as follows: no appointments and no contacts gives 1; a fullname whose
		' parent folder does not exist gives 2, and no status box is shown; otherwise the job
		' starts and the result is 0.
		If (itemCount() <= 0) Then Return 1
		Dim path As String = Strings.Pathes.parent_path(fullname)
		Dim dinfo As DirectoryInfo = New DirectoryInfo(path)
		If ((Not dinfo Is Nothing) AndAlso dinfo.Exists) Then
			' The caller's callback is kept in a shared field because the status box is given
			' StatusBoxCallback instead. That wrapper adds the LoadOrSaveError left behind by the
			' worker.
			LoadOrSaveCallback = fnCallback
			Pronto.StandardDialogs.StatusBox.Show( _
									BrlMsg, SpeechMsg, _
									New StandardDialogs.StatusBox.fnDoWork(AddressOf SaveToDatabaseFile), _
									fullname, _
									New StandardDialogs.StatusBox.fnStatusBox_WorkDone(AddressOf SaveOrLoadOrDel_IsDone), _
									AddressOf StatusBoxCallback, _
									3000, _
									0, _
									500)
			Return 0
		End If
		Return 2
	End Function
	''' <summary>
	''' Passes the result of the status box to the caller's callback
	''' </summary>
	''' <param name="result"></param>
	''' <remarks></remarks>
	Private Shared Sub StatusBoxCallback(ByVal result As System.Windows.Forms.DialogResult)
		' Reports the error from the most recent SaveToDatabaseFile together with the dialog
		' result. If no callback was stored, the result is dropped.
		If Not LoadOrSaveCallback Is Nothing Then
			LoadOrSaveCallback.Invoke(result, LoadOrSaveError)
		End If
	End Sub
	''' <summary>
	''' Statusbox-Thread: Restores our databases from the given file
	''' </summary>
	''' <param name="cookie"></param>
	''' <remarks></remarks>
	Private Shared Sub LoadFromDatabaseFile(ByVal cookie As Object)
		' Runs on the status box worker with fullname as the cookie. SetBusy comes first so the
		' done test does not see an idle state before the restore's item events begin. The beep
		' started here is stopped by SaveOrLoadOrDel_IsDone.
		Dim fullname As String = CType(cookie, String)
		SetBusy()
		Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)

		RestoreAppointments(fullname)
		Globals.Util.RestoreDatabaseByID(ProntoLib.Utilities.DBID.DB_Contacts, fullname)
		Globals.Util.RestoreDatabaseByID(ProntoLib.Utilities.DBID.DB_POutlookNotes, fullname)

	End Sub
	''' <summary>
	''' Statusbox-Thread: Saves our databases to the given file
	''' </summary>
	''' <param name="cookie"></param>
	''' <remarks></remarks>
	Private Shared Sub SaveToDatabaseFile(ByVal cookie As Object)
		' The error is reset first so a failure from an earlier save is not reported for this one.
		LoadOrSaveError = enError.NoError
		Dim realFullname As String = CType(cookie, String)
		' Contacts, notes and, in database mode, appointments are backed up into this relative
		' temp file. The file is then copied over realFullname, so an existing target is touched
		' only after every backup has succeeded.
		Dim tmpFullname As String = "DatabasesTemp.pdb"
		SetBusy()
		Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)

		' Appointments go either to a separate XML file, named by GetXMLFilename, or into the temp
		' database. An XML failure jumps to the OnError label at the end, which skips contacts and
		' notes.
		If Config.BackupAppointmentsToXML Then
			If Not StreamAppointments.BackupDatabase(GetXMLFilename(realFullname)) Then
				LoadOrSaveError = enError.SaveError_AppointmentsToXML
				GoTo OnError
			End If
		Else
			Try
				Globals.Util.BackupDatabaseByID(ProntoLib.Utilities.DBID.DB_POutlookCalendar, tmpFullname)
			Catch ex As Exception
				LoadOrSaveError = enError.SaveError_AppointmentsToDB
				Exit Sub
			End Try
		End If
		' Contacts and notes always go to the temp database. An exception from either one is
		' reported as SaveError_ContactsToDB.
		Try
			Globals.Util.BackupDatabaseByID(ProntoLib.Utilities.DBID.DB_Contacts, tmpFullname)
			Globals.Util.BackupDatabaseByID(ProntoLib.Utilities.DBID.DB_POutlookNotes, tmpFullname)
		Catch ex As Exception
			LoadOrSaveError = enError.SaveError_ContactsToDB
			Exit Sub
		End Try
		' Re-arms the 800 ms busy window before the file copy, so the done test does not fire
		' while the copy is running.
		SetBusy()
		Try
			' The existing target is deleted before the copy because File.Copy without overwrite
			' throws if the target exists. A failure here is also reported as
			' SaveError_ContactsToDB.
			If File.Exists(realFullname) Then
				File.Delete(realFullname)
			End If
			File.Copy(tmpFullname, realFullname)
			File.Delete(tmpFullname)
		Catch ex As Exception
			LoadOrSaveError = enError.SaveError_ContactsToDB
			Exit Sub
		End Try

		' The preferred path is the card or flash backup path, depending on the setting, and it is
		' compared case-insensitively. A save to any other path leaves OriginalState unchanged, so
		' it stays False after an edit.
		Dim prefered As String

		If (OutlookDatabaseSettings.DbSettings.AutoSaveToStorageCard) Then
			prefered = OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupCard
		Else
			prefered = OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupFlash
		End If
		If realFullname.ToLower = prefered.ToLower Then
			OriginalState = True
		End If
OnError:
	End Sub
	''' <summary>
	''' Return True if the job of saving or loading is done
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function SaveOrLoadOrDel_IsDone() As Boolean

		' The status box polls this as its done test. The job ends once busy has stayed False for
		' a full timer period, not when the worker returns, because item events raised during a
		' restore or delete keep calling SetBusy. The beep is stopped at that point.
		If Not busy Then _
			Audio.BusyBeep_Stop(False)

		Return (Not busy)
	End Function


#End Region


#Region "Deleting Items"
	''' <summary>
	''' Delete items
	''' </summary>
	''' <param name="BrlMsg"></param>
	''' <param name="SpeechMsg"></param>
	''' <param name="fnCallback"></param>
	''' <returns>0: all right
	'''1: nothing to delete</returns>
	''' <remarks></remarks>
	Friend Shared Function AsyncDeleteDatabaseItems(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByRef fnCallback As Pronto.StandardDialogs.StatusBox.fnStatusBoxDone) As Integer
		' Returns 1 when there is nothing to delete. Otherwise the partnership is removed and
		' DelDatabaseItems runs with a Nothing cookie, and the result is 0.
		If (itemCount() = 0) Then Return 1
		DeletePartnership()

		Pronto.StandardDialogs.StatusBox.Show( _
						BrlMsg, SpeechMsg, _
						New StandardDialogs.StatusBox.fnDoWork(AddressOf DelDatabaseItems), _
						Nothing, _
						New StandardDialogs.StatusBox.fnStatusBox_WorkDone(AddressOf SaveOrLoadOrDel_IsDone), _
						fnCallback, _
						3000, _
						0, _
						500)
		Return 0
	End Function
	''' <summary>
	''' Delete Database Items
	''' </summary>
	''' <param name="cookie"></param>
	''' <remarks></remarks>
	Private Shared Sub DelDatabaseItems(ByVal cookie As Object)
		' Both counts are read before any removal. Items are removed from the last index down so
		' the remaining indices stay valid as the list shrinks. Each removal raises ItemDeleted,
		' which calls SetBusy and keeps the job busy. Notes are not removed here.
		Dim osess As OutlookSession = OutlookSession
		Dim acnt As Integer = osess.Appointments.Items.Count
		Dim ccnt As Integer = osess.Contacts.Items.Count
		SetBusy()
		Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)
		For i As Integer = acnt - 1 To 0 Step -1
			osess.Appointments.Items.RemoveAt(i)
		Next
		For i As Integer = ccnt - 1 To 0 Step -1
			osess.Contacts.Items.RemoveAt(i)
		Next
		' Breaks into an attached debugger if any appointment or contact survived the loops.
		If (itemCount() > 0) Then Debugger.Break()

		' Raised once after the bulk change, so listeners can reload once rather than reacting to
		' each item.
		RaiseEvent ManyAppointmentsChanged()
	End Sub
#End Region


#Region "Restoring from Appointment Databases"
	''' <summary>
	''' Restore All Appointments
	''' </summary>
	''' <param name="DatabaseFilename"></param>
	''' <remarks></remarks>
	Private Shared Sub RestoreAppointments(ByVal DatabaseFilename As String)
		' The XML path is used only when XML backup is enabled and the matching XML file exists.
		' In that case the calendar is cleared and refilled from the XML. Otherwise the calendar
		' database is restored from the database file itself; for example, with XML enabled but
		' the XML file missing, the database restore runs instead.
		Dim fullname As String = GetXMLFilename(DatabaseFilename)
		If Config.BackupAppointmentsToXML AndAlso File.Exists(fullname) Then
			OutlookSession.Appointments.Items.Clear()
			StreamAppointments.RestoreDatabase(fullname)
		Else
			Globals.Util.RestoreDatabaseByID(ProntoLib.Utilities.DBID.DB_POutlookCalendar, DatabaseFilename)
		End If
		RaiseEvent ManyAppointmentsChanged()
	End Sub
	''' <summary>
	''' Gets the right Appointment-Backupfilename for the given Databasefilename
	''' </summary>
	''' <param name="DatabaseFileName"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function GetXMLFilename(ByVal DatabaseFileName As String) As String
		' Uses an exact, case-sensitive comparison with the card backup path. Every other name,
		' including the flash path and custom paths, maps to the flash XML file.
		' SaveToDatabaseFile compares paths case-insensitively, so the two checks can disagree on
		' case alone.
		Dim retval As String
		If DatabaseFileName = OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupCard Then
			retval = OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupAppointments_Card
		Else
			retval = OutlookDatabaseSettings.OutlookDatabaseSettings_Strings.Path_BackupAppointments_Flash
		End If
		Return retval
	End Function
#End Region

#Region "Setting OriginalState"
	''' <summary>
	''' Handles all six session events. It marks the data as unsaved, re-arms the busy window and
	''' resets the loader's startup timer.
	''' </summary>
	Friend Shared Sub OnItemChanged(ByVal sender As Object, ByVal e As InTheHand.WindowsMobile.PocketOutlook.PimItemEventArgs)
		OriginalState = False
		SetBusy()
		Loader.ResetStartupTimer()
	End Sub
#End Region

#Region "WORKAROUND TILL OUTLOOK HAS NO PROGESSS_CHANGED"
	''' <summary>
	''' Declared WithEvents so that busyTimer_Tick handles its Tick event. It is created lazily by
	''' the first SetBusy.
	''' </summary>
	Private Shared WithEvents busyTimer As System.Windows.Forms.Timer

	''' <summary>
	''' Each call restarts the 800 ms countdown by disabling and re-enabling the timer, and busy
	''' stays True until one full period passes with no further call. For example, calls at 0 ms and
	''' 500 ms clear busy at about 1300 ms.
	''' </summary>
	Public Shared Sub SetBusy()

		busy = True
		If (busyTimer Is Nothing) Then
			busyTimer = New System.Windows.Forms.Timer
		End If
		If busyTimer.Enabled Then
			busyTimer.Enabled = False
		End If
		busyTimer.Interval = 800
		busyTimer.Enabled = True
	End Sub

	Public Shared Function IsBusy() As Boolean
		Return busy
	End Function

	''' <summary>
	''' One-shot: the timer disables itself, so busy changes only on the next SetBusy.
	''' </summary>
	Private Shared Sub busyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles busyTimer.Tick
		busyTimer.Enabled = False
		busy = False
	End Sub
#End Region

#Region "Very Intrusive..."
	''' <summary>
	''' Decodes the appointment's BodyInk bytes with code page 1252 and extracts the plain text with
	''' decode_rtf.
	''' </summary>
	Public Shared Function GetBodyInkString(ByVal app As Appointment) As String
		Return decode_rtf(get_str(app.BodyInk))
	End Function

	Public Shared Function GetBodyInkString_FromBodyInk(ByVal BodyInk() As Byte) As String
		Return decode_rtf(get_str(BodyInk))
	End Function

	''' <summary>
	''' Reads two hex digits per byte, and integer division drops an odd trailing digit, so "7B5C7"
	''' yields 2 bytes. A non-hex pair makes Convert.ToByte throw to the caller; ReadMyApp catches
	''' this.
	''' </summary>
	Public Shared Function GetBodyInkString_FromHex(ByVal HexInk As String) As String
		Dim cnt As Integer = HexInk.Length \ 2
		Dim arr(cnt - 1) As Byte
		Dim i As Integer = 0
		For i = 0 To cnt - 1
			arr(i) = System.Convert.ToByte(HexInk.Substring(i * 2, 2), 16)
		Next
		Dim str As String = get_str(arr)
		Dim retval As String = decode_rtf(str)
		Return retval
	End Function

	Public Shared Function GetBodyInk(ByVal txt As String) As Byte()
		txt = txt.Replace("\", "\u92?")
		txt = txt.Replace("{", "\u123?")
		txt = txt.Replace("}", "\u125?")
		txt = txt.Replace("ä", "\'e4")
		txt = txt.Replace("ö", "\'f6")
		txt = txt.Replace("ü", "\'fc")
		txt = txt.Replace("Ä", "\'c4")
		txt = txt.Replace("Ö", "\'d6")
		txt = txt.Replace("Ü", "\'dc")
		txt = txt.Replace("ß", "\'df")
		Dim sb As New StringBuilder
		For Each c As Char In txt

			If AscW(c) > 255 Then
				sb.Append("\u")
				sb.Append(AscW(c).ToString)
				sb.Append("?")
			Else
				sb.Append(c)
			End If
		Next
		Dim txt2 As String = "{\rtf1 " + sb.ToString() + "}"
		' Code page 1252 yields one byte per character here, because every character above 255 was
		' escaped. The array therefore has txt2.Length bytes and is grown by one to add a
		' terminating zero byte; a 10-character RTF string gives 11 bytes.
		Dim enc As Encoding = System.Text.Encoding.GetEncoding(1252)
		Dim arr(txt2.Length) As Byte
		arr = enc.GetBytes(txt2)
		ReDim Preserve arr(txt2.Length)
		arr(txt2.Length) = 0

		Return arr
	End Function
	''' <summary>
	''' Maps each byte to one character with code page 1252. The zero byte that GetBodyInk appends
	''' falls after the closing brace at level 0, so decode_rtf drops it.
	''' </summary>
	Private Shared Function get_str(ByVal b() As Byte) As String
		Dim enc As Encoding = System.Text.Encoding.GetEncoding(1252)
		Dim retval As String = enc.GetString(b, 0, b.GetLength(0))
		Return retval
	End Function
	Private Shared Function decode_rtf(ByVal rtf_str As String) As String
		Dim c As Char
		Dim retval As String = ""
		Dim level As Integer = 0
		Dim state As Integer = 0
		Dim tag As String = ""
		' \'20 is turned into a literal space before parsing, so it is kept at depth 1 without
		' going through DoTag.
		rtf_str = rtf_str.Replace("\'20", " ")
		level = 0
		state = 0
		For Each c In rtf_str
			Select Case c
				Case "{"
					If state > 0 Then DoTag(tag, level, retval)
					level = level + 1
					state = 0

				Case "}"
					If state > 0 Then DoTag(tag, level, retval)
					level = level - 1
					state = 0

				Case "\"
					If state > 0 Then DoTag(tag, level, retval)
					state = 1
					tag = ""

				Case " "
					If state > 0 Then
						DoTag(tag, level, retval)
						state = 0
					ElseIf level = 1 Then
						retval = retval & " "
					End If


				Case Microsoft.VisualBasic.ChrW(10), Microsoft.VisualBasic.ChrW(13)
					If state > 0 Then DoTag(tag, level, retval)
					state = 0

				Case Else
					' The text test runs before tag collection, so characters that belong to a
					' control word are never added to the output.
					If state = 0 And level = 1 Then retval = retval & c
					If state = 1 Then
						tag = tag & c
						If tag.Length = 3 AndAlso tag.StartsWith("'") Then
							DoTag(tag, level, retval)
							state = 0
						ElseIf tag.Length >= 3 AndAlso tag.StartsWith("u") AndAlso Not Char.IsNumber(tag.Chars(tag.Length - 1)) Then
							DoTag(tag, level, retval)
							state = 0
						End If
					End If
			End Select
		Next
		Return retval.Trim
	End Function

	''' <summary>
	''' Ignores any tag outside depth 1. A u tag drops its leading "u" and its final placeholder
	''' character, so "u92?" yields character 92, a backslash; a parse failure is silently ignored.
	''' Of the other tags, par adds a CR and the seven listed \' escapes add their letters. Every
	''' other tag, including any other \'xx escape, adds nothing.
	''' </summary>
	Private Shared Sub DoTag(ByVal Tag As String, ByVal level As Integer, ByRef str As String)
		If level = 1 Then
			If Tag.StartsWith("u") Then
				Try
					Dim u As Integer = Convert.ToInt32(Tag.Substring(1, Tag.Length - 2))
					str = str & Microsoft.VisualBasic.ChrW(u)
				Catch ex As Exception

				End Try

			Else
				Select Case Tag
					Case "par"
						str = str & Microsoft.VisualBasic.ChrW(13)
					Case "'e4"
						str = str & "ä"
					Case "'f6"
						str = str & "ö"
					Case "'fc"
						str = str & "ü"
					Case "'c4"
						str = str & "Ä"
					Case "'d6"
						str = str & "Ö"
					Case "'dc"
						str = str & "Ü"
					Case "'df"
						str = str & "ß"
				End Select
			End If
		End If
	End Sub
#End Region

	''' <summary>
	''' Defines the XML layout: a Pronto_Calendar root holding Timezone, Nonrecurring_Appointments
	''' and Recurring_Appointments. Elements inside each group are named App_n or RApp_n, counted
	''' from 1. The reader ignores those element names and only looks at which group holds them.
	''' </summary>
	Public Class StreamAppointments

		''' <summary>
		''' Writes the given Appointments to the given file
		''' </summary>
		''' <param name="App"></param>
		''' <param name="RApp"></param>
		''' <param name="filename"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function WriteToFile(ByVal App As System.Collections.ArrayList, ByVal RApp As System.Collections.ArrayList, ByVal filename As String) As Boolean
			' Builds the whole document in memory first. The old file is deleted and the document
			' saved inside one Try, and any exception returns False. Save writes the UTF-16
			' declared here, which matches the Unicode reader in ReadAppointmentsFromFile.
			Dim result As Boolean = False
			Dim doc As New Xml.XmlDocument()
			Dim dec As Xml.XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-16", "")
			'<?xml version="1.0" encoding="UTF-16"?>
			doc.AppendChild(dec)
			Dim el As Xml.XmlElement = doc.CreateElement("Pronto_Calendar")
			'<Pronto_Calendar>
			doc.AppendChild(el)

			Dim e2 As Xml.XmlElement = doc.CreateElement("Timezone")
			' Stores the current zone's standard name so that SaveToPOOM can switch to that zone
			' while restoring.
			e2.InnerText = Clock.TimeZone.StandardName
			el.AppendChild(e2)

			'<Nonrecurring_Appointments>
			e2 = doc.CreateElement("Nonrecurring_Appointments")
			Dim cnt As Integer = 1
			el.AppendChild(e2)
			For Each item As Appointment In App
				AddAppointment(e2, "App_" & cnt.ToString, item, False)
				cnt += 1
			Next
			'</Nonrecurring_Appointments>

			'<Recurring_Appointments>
			e2 = doc.CreateElement("Recurring_Appointments")
			cnt = 1
			el.AppendChild(e2)
			For Each item As Appointment In RApp
				AddAppointment(e2, "RApp_" & cnt.ToString, item, False)
				cnt += 1
			Next
			'</Recurring_Appointments>

			'</Pronto_Calendar>

			Try
				If File.Exists(filename) Then
					File.Delete(filename)
				End If
				doc.Save(filename)
				result = True
			Catch ex As Exception

			End Try

			Return result
		End Function

		''' <summary>
		''' Splits the session's appointments into recurring and non-recurring lists in enumeration
		''' order and hands both to WriteToFile. Returns False only when writing the file fails.
		''' </summary>
		Friend Shared Function BackupDatabase(ByVal Filename As String) As Boolean
			Dim app As Appointment
			Dim aps As New ArrayList
			Dim rapps As New ArrayList
			Dim result As Boolean = False

			'reading apps
			For Each app In OutlookSession.Appointments.Items
				If app.IsRecurring Then
					rapps.Add(app)
				Else
					aps.Add(app)
				End If
			Next

			result = WriteToFile(aps, rapps, Filename)
			Return result
		End Function

#Region "Subs to create the XMLDocument"
		''' <summary>
		''' Each overload appends one child element named by key. Booleans are written as lowercase
		''' "true" or "false", which the readers compare exactly.
		''' </summary>
		Private Shared Sub AddChild(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal value As Boolean)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			If value Then
				e2.InnerText = "true"
			Else
				e2.InnerText = "false"
			End If
			e.AppendChild(e2)
		End Sub
		Private Shared Sub AddChild(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal value As String)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			e2.InnerText = value
			e.AppendChild(e2)
		End Sub
		Private Shared Sub AddChild(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal value As Long)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			e2.InnerText = value.ToString()
			e.AppendChild(e2)
		End Sub

		''' <summary>
		''' Writes each byte as two lowercase hex digits, so {10, 255} becomes "0aff".
		''' GetBodyInkString_FromHex reverses this.
		''' </summary>
		Private Shared Sub AddChild(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal value() As Byte)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			Dim b As Byte
			Dim stmp As String
			Dim str As String = ""
			For Each b In value
				stmp = Convert.ToString(b, 16)
				If (stmp.Length = 1) Then
					stmp = "0" & stmp
				End If
				str &= stmp
			Next
			e2.InnerText = str
			e.AppendChild(e2)
		End Sub

		''' <summary>
		''' Writes "yyyy-MM-dd", and adds " HH:mm" only when the hour or minute is non-zero; seconds
		''' are dropped. Midnight gives the 10-character date only, and 09:05 adds " 09:05". GetDate
		''' reads these fixed positions back.
		''' </summary>
		Private Shared Sub AddChild(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal value As System.DateTime)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			Dim str As String = ""
			str = value.Year.ToString & "-"
			If value.Month < 10 Then str &= "0"
			str &= value.Month.ToString & "-"
			If value.Day < 10 Then str &= "0"
			str &= value.Day.ToString
			If (value.Hour <> 0) Or (value.Minute <> 0) Then
				str &= " "
				If value.Hour < 10 Then str &= "0"
				str &= value.Hour.ToString & ":"
				If value.Minute < 10 Then str &= "0"
				str &= value.Minute.ToString
			End If
			e2.InnerText = str
			e.AppendChild(e2)
		End Sub

		''' <summary>
		''' Writes only the values that differ from MyApp's defaults, so omitted elements restore as
		''' defaults. BodyInk is skipped when it is empty or a single zero byte, and recipients are
		''' written only for timed appointments. A series master gets recurrence data, plus
		''' DurationMinutes when it is all-day, but no Start or End. Exceptions are called with
		''' IsException True, which writes Start and End instead of a recurrence.
		''' </summary>
		Private Shared Sub AddAppointment(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal app As Appointment, ByVal IsException As Boolean)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			e.AppendChild(e2)

			If app.Subject <> "" Then
				AddChild(e2, "Subject", app.Subject)
			End If
			If app.Location <> "" Then
				AddChild(e2, "Location", app.Location)
			End If
			If app.Body <> "" Then
				AddChild(e2, "Body", app.Body)
			End If
			If (app.BodyInk.GetLength(0) > 1) OrElse (app.BodyInk.GetLength(0) = 1 AndAlso app.BodyInk(0) <> 0) Then
				AddChild(e2, "BodyInk", app.BodyInk)
			End If
			AddReminder(e2, app)
			If app.Sensitivity <> Sensitivity.Normal Then
				AddChild(e2, "Sensitivity", app.Sensitivity)
			End If
			If app.BusyStatus <> BusyStatus.Busy Then
				AddChild(e2, "BusyStatus", app.BusyStatus)
			End If
			If app.Categories <> "" Then
				AddChild(e2, "Categories", app.Categories)
			End If
			If (Not app.AllDayEvent) AndAlso (app.Recipients.Count > 0) Then
				AddRecipients(e2, app)
			End If
			Dim FakedAllday As Boolean = False
			' An all-day item whose start is not at midnight, when it is non-recurring or an
			' exception, is written as a timed item. AllDayEvent is left out, and the real Start
			' and Start plus Duration are written. For example, an all-day item starting at 08:00
			' with a one-day duration gets Start at 08:00 and End at 08:00 the next day.
			If app.AllDayEvent AndAlso app.Start.Date <> app.Start Then
				If Not app.IsRecurring OrElse IsException Then
					FakedAllday = True
				End If
			End If
			If app.AllDayEvent And (Not FakedAllday) Then
				AddChild(e2, "AllDayEvent", app.AllDayEvent)
			End If

			If (Not IsException) AndAlso app.IsRecurring Then
				AddRecurrenceData(e2, app)
				If app.AllDayEvent Then
					AddChild(e2, "DurationMinutes", Convert.ToInt64(app.Duration.TotalMinutes))
				End If
			Else
				If FakedAllday Then
					AddChild(e2, "Start", app.Start)
					AddChild(e2, "End", app.Start.Add(app.Duration))
				Else
					If app.AllDayEvent Then
						AddChild(e2, "Start", app.Start.Date)
						AddChild(e2, "End", app.End.Date)
					Else
						AddChild(e2, "Start", app.Start)
						AddChild(e2, "End", app.End)
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' <recipient_1>
		'''		<Name>"name"</Name>
		'''		<Address>address</Address>
		''' </recipient_1>
		''' </summary>
		''' <param name="e"></param>
		''' <param name="app"></param>
		''' <remarks></remarks>
		Private Shared Sub AddRecipients(ByVal e As Xml.XmlElement, ByVal app As Appointment)
			' Numbers the recipients recipient_1, recipient_2 and so on. The reader matches the
			' "recipient_" prefix and compares the Name and Address element names
			' case-insensitively.
			Dim cnt As Integer = 1
			Dim e2 As Xml.XmlElement
			Dim rec As Recipient
			For Each rec In app.Recipients
				e2 = e.OwnerDocument.CreateElement("recipient_" + cnt.ToString)
				e.AppendChild(e2)
				AddChild(e2, "Name", rec.Name)
				AddChild(e2, "Address", rec.Address)
				cnt += 1
			Next
		End Sub
		''' <summary>
		'''  <Reminder>
		'''				<!-- contains 4 comma-seperated entries
		'''				bool ReminderSet ( true | false ),
		'''				int ReminderMinutesBeforeStart,
		'''				bool ReminderSound ( true | false ),
		'''				string ReminderSoundFile. 	-->
		'''			</Reminder>
		''' </summary>
		''' <param name="e"></param>
		''' <param name="app"></param>
		''' <remarks></remarks>
		Private Shared Sub AddReminder(ByVal e As Xml.XmlElement, ByVal app As Appointment)
			' Produces four comma-separated fields, for example "true,15,false,alarm.wav".
			' GetReminder applies them only when splitting gives exactly four parts, so a sound
			' file name that contains a comma leaves every reminder field at its default on
			' restore.
			Dim txt As String
			If app.ReminderSet Then
				txt = "true,"
			Else
				txt = "false,"
			End If
			txt &= app.ReminderMinutesBeforeStart.ToString & ","
			If app.ReminderSound Then
				txt &= "true,"
			Else
				txt &= "false,"
			End If
			txt &= app.ReminderSoundFile
			AddChild(e, "Reminder", txt)
		End Sub

		''' <summary>
		'''  <AppointmentRecurrence>
		'''		<RecurrenceType>2 (weekly)</RecurrenceType>
		'''<!-- depending on the RecurrenceType, the following vars may be present:
		'''		<Interval>1</Interval>
		'''		<MonthOfYear>Janurary (skip for weekly and monthly)</MonthOfYear>
		'''		<DayOfMonth> 1 (monthly and yearly)</DayOfMonth>
		'''		<Instance>
		'''		<DaysOfWeekMask>(monthly each xxx x-th of the month, yearly each xxx of January)</DaysOfWeekMask>
		'''-->
		'''		<PatternStart>2000-01-01</PatternStart>
		'''		<NoEndDate>(bool) true | false</NoEndDate>
		'''		<PatternEndDate>2000-01-01</PatternEndDate>
		'''		<DurationMinutes>60</DurationMinutes>
		'''		<Exceptions>
		'''			<Exc_1>
		'''				<OriginalDate>2006-03-24</OriginalDate>
		'''				<Deleted>(bool) true | false</Deleted>
		'''				<Appointment>	<!-- like toplevel-appointments -->
		'''				</Appointment>
		'''			</Exc_1>
		'''		</Exceptions>
		'''  </AppointmentRecurrence>
		''' </summary>
		''' <param name="e"></param>
		''' <param name="app"></param>
		''' <remarks></remarks>
		Private Shared Sub AddRecurrenceData(ByVal e As System.Xml.XmlElement, ByVal app As Appointment)
			' RecurrenceType is stored as a number. PatternStart is the date alone for all-day
			' series and the date plus the start time otherwise. PatternEndDate is written only
			' when the series has an end, and DurationMinutes only for timed series; all-day
			' series store it on the appointment instead. Exceptions are numbered from Exc_1.
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement("AppointmentRecurrence")
			e.AppendChild(e2)
			AddChild(e2, "RecurrenceType", CType(app.RecurrencePattern.RecurrenceType, Long))
			AddTypeDependentInfos(e2, app.RecurrencePattern)
			If app.AllDayEvent Then
				AddChild(e2, "PatternStart", app.Recurrencepattern.PatternStartDate.Date)
			Else
				AddChild(e2, "PatternStart", app.RecurrencePattern.PatternStartDate.Date.Add(app.RecurrencePattern.PatternStartTime.TimeOfDay))
			End If

			AddChild(e2, "NoEndDate", app.RecurrencePattern.NoEndDate)
			If Not app.RecurrencePattern.NoEndDate Then
				AddChild(e2, "PatternEndDate", app.RecurrencePattern.PatternEndDate.Date)
			End If
			If Not app.AllDayEvent Then
				AddChild(e2, "DurationMinutes", Convert.ToInt64(app.RecurrencePattern.Duration.TotalMinutes))
			End If
			If app.RecurrencePattern.Exceptions.Count > 0 Then
				Dim exc As RecurrenceException
				Dim e3 As Xml.XmlElement = e2.OwnerDocument.CreateElement("Exceptions")
				e2.AppendChild(e3)
				Dim cnt As Integer = 0
				For Each exc In app.RecurrencePattern.Exceptions
					cnt += 1
					AddException(e3, "Exc_" & cnt.ToString, exc)
				Next
			End If
		End Sub

		''' <summary>
		''' Writes only the fields meaningful for the type. Interval is written for every type
		''' except Year and YearNth, MonthOfYear for Year and YearNth, and DayOfMonth for Month and
		''' Year. Instance is written for MonthNth and YearNth, and DaysOfWeekMask for Week,
		''' MonthNth and YearNth. Fill_TypeDependentInfos applies the same table on restore.
		''' </summary>
		Private Shared Sub AddTypeDependentInfos(ByVal e As Xml.XmlElement, ByVal rp As AppointmentRecurrence)
			Select Case rp.RecurrenceType
				Case RecurrenceType.Year, RecurrenceType.YearNth
					'nothing to do
				Case Else
					AddChild(e, "Interval", rp.Interval)
			End Select
			If (rp.RecurrenceType = RecurrenceType.Year) Or (rp.RecurrenceType = RecurrenceType.YearNth) Then
				AddChild(e, "MonthOfYear", CType(rp.MonthOfYear, Long))
			End If
			If (rp.RecurrenceType = RecurrenceType.Month) Or (rp.RecurrenceType = RecurrenceType.Year) Then
				AddChild(e, "DayOfMonth", rp.DayOfMonth)
			End If
			If (rp.RecurrenceType = RecurrenceType.MonthNth) Or (rp.RecurrenceType = RecurrenceType.YearNth) Then
				AddChild(e, "Instance", CType(rp.Instance, Long))
			End If
			If (rp.RecurrenceType = RecurrenceType.Week) Or (rp.RecurrenceType = RecurrenceType.MonthNth) Or (rp.RecurrenceType = RecurrenceType.YearNth) Then
				AddChild(e, "DaysOfWeekMask", CType(rp.DaysOfWeekMask, Long))
			End If
		End Sub
		''' <summary>
		''' A deleted occurrence stores only its OriginalDate date and the Deleted flag. A changed
		''' occurrence instead nests a full Appointment element, written with IsException True.
		''' </summary>
		Private Shared Sub AddException(ByVal e As System.Xml.XmlElement, ByVal key As String, ByVal ex As RecurrenceException)
			Dim e2 As Xml.XmlElement = e.OwnerDocument.CreateElement(key)
			e.AppendChild(e2)
			AddChild(e2, "OriginalDate", ex.OriginalDate.Date)
			If ex.Deleted Then
				AddChild(e2, "Deleted", ex.Deleted)
			Else
				AddAppointment(e2, "Appointment", ex.AppointmentItem, True)
			End If
		End Sub
#End Region

		''' <summary>
		''' Returns 0 on success, 1 when the file is missing, and 2 when the XML does not parse or
		''' the root is not Pronto_Calendar. Both lists are cleared first, even when reading fails.
		''' Setting XmlResolver to Nothing keeps external resources unresolved. TimeZoneName
		''' defaults to the current clock zone when no Timezone element is present.
		''' </summary>
		Public Shared Function ReadAppointmentsFromFile(ByVal fullname As String, ByRef TimeZoneName As String, ByVal Apps As System.Collections.ArrayList, ByRef RApps As System.Collections.ArrayList) As Integer
			Apps.Clear()
			RApps.Clear()

			Dim document As New System.Xml.XmlDocument
			document.XmlResolver = Nothing
			If (System.IO.File.Exists(fullname)) Then
				Dim str As New System.IO.StreamReader(fullname, System.Text.Encoding.Unicode)
				Dim fileContents As String = str.ReadToEnd()
				str.Close()
				Try
					document.LoadXml(fileContents)
				Catch ex1 As Exception
					Return 2
				End Try
			Else
				Return 1
			End If

			Dim elementXML As Xml.XmlElement = document.DocumentElement
			'<?xml version="1.0" encoding="UTF-16"?>
			'<Pronto_Calendar>

			If (elementXML Is Nothing) OrElse (elementXML.Name <> "Pronto_Calendar") Then
				Return 2
			End If

			TimeZoneName = Clock.TimeZone.StandardName
			For Each child As Xml.XmlElement In elementXML.ChildNodes
				If (child.Name = "Timezone") Then
					TimeZoneName = child.InnerText
					Exit For
				End If
			Next

			For Each child As Xml.XmlElement In elementXML.ChildNodes
				If child.Name = "Nonrecurring_Appointments" Then
					For Each ch2 As Xml.XmlElement In child.ChildNodes
						Apps.Add(ReadMyApp(ch2))
					Next
				ElseIf child.Name = "Recurring_Appointments" Then
					For Each ch2 As Xml.XmlElement In child.ChildNodes
						RApps.Add(ReadMyApp(ch2))
					Next
				End If
			Next
			Return 0
		End Function

		''' <summary>
		''' If the file's zone name differs from the current one and a zone with that standard name
		''' exists, the device clock zone is switched while items are added and set back afterwards.
		''' An unknown name means no switch. Existing appointments are kept. Each item gets AddNew,
		''' FillAppointment and Update, and one that throws is skipped without being counted, so
		''' appcnt and rappcnt count only the items that succeeded.
		''' </summary>
		Public Shared Sub SaveToPOOM(ByVal TimeZoneName As String, ByVal Apps As System.Collections.ArrayList, ByVal RApps As System.Collections.ArrayList, ByRef appcnt As Integer, ByRef rappcnt As Integer)
			Dim startTimeZone As TimeZoneInformation = Clock.TimeZone

			If (TimeZoneName <> "") AndAlso (startTimeZone.StandardName <> TimeZoneName) Then
				For Each tzi As TimeZoneInformation In CLOCK.TimeZones
					If (tzi.StandardName = TimeZoneName) Then
						Clock.TimeZone = tzi
						Exit For
					End If
				Next
			End If


			Dim osess As OutlookSession = OutlookSession
			appcnt = 0 : rappcnt = 0
			Dim app As MyApp
			Dim app2 As Appointment
			For Each app In Apps
				Try
					app2 = osess.Appointments.Items.AddNew()
					app.FillAppointment(app2, False)
					app2.Update()
					appcnt += 1
				Catch ex As Exception

				End Try
			Next
			For Each app In RApps
				Try
					app2 = osess.Appointments.Items.AddNew()
					app.FillAppointment(app2, False)
					app2.Update()
					rappcnt += 1
				Catch ex As Exception

				End Try
			Next

			If (Clock.TimeZone.StandardName <> startTimeZone.StandardName) Then
				'for the good way also the reminder should be recalculated, which is really too much work
				'but we should reset the TimeZone at least *g*
				Clock.TimeZone = startTimeZone
			End If
		End Sub

		''' <summary>
		''' Reads the file and adds its appointments only when the read returns 0. The added-item
		''' counts are not used further.
		''' </summary>
		Friend Shared Sub RestoreDatabase(ByVal Filename As String)
			Dim apps As New ArrayList
			Dim rapps As New ArrayList
			Dim startname As String = ""
			Dim cnt As Integer
			Dim cnt2 As Integer
			If ReadAppointmentsFromFile(Filename, startname, apps, rapps) = 0 Then
				SaveToPOOM(startname, apps, rapps, cnt, cnt2)
			End If
		End Sub

#Region "Read from File, Classes"
		''' <summary>
		''' My own class to keep a persistent-calendar data in Appointments
		''' </summary>
		''' <remarks></remarks>
		Private Class MyApp
			''' <summary>
			''' Defaults match the values the writer omits, so a missing element restores the
			''' default. A RecurrencePattern of Nothing marks a non-recurring item.
			''' </summary>
			Public Subject As String = ""
			Public Location As String = ""
			Public Body As String = ""
			Public BodyInk() As Byte = New Byte() {}
			Public ReminderSet As Boolean = False
			Public ReminderMinutesBeforeStart As Integer = 0
			Public ReminderSound As Boolean = False
			Public ReminderSoundfile As String = ""
			Public Categories As String = ""
			Public Sensitivity As Sensitivity = Sensitivity.Normal
			Public BusyStatus As BusyStatus = BusyStatus.Busy
			Public Recipients As New List(Of Recipient)
			Public AllDayEvent As Boolean = False
			Public Start As System.DateTime = System.DateTime.MinValue
			Public [End] As System.DateTime = System.DateTime.MinValue
			Public Duration As TimeSpan = TimeSpan.MinValue
			Public RecurrencePattern As MyReccurrencePattern = Nothing

			''' <summary>
			''' Creates by the given Informations a Outlook-Appointment
			''' </summary>
			''' <returns></returns>
			''' <remarks></remarks>
			Public Function CreateAppointment() As Appointment
				' Fills a new Appointment that is not added to any session.
				Dim app As New Appointment
				FillAppointment(app, False)
				Return app
			End Function
			''' <summary>
			''' For a series, the pattern is set and the master saved with Update before exceptions
			''' are looked up with GetOccurrence. Exception entries then either delete or refill the
			''' matching occurrence.
			''' </summary>
			Public Sub FillAppointment(ByRef app As Appointment, ByVal IsException As Boolean)

				app.Subject = Subject
				app.Location = Location

				' The body is taken from BodyInk, or from Body when the ink holds no text, and cut
				' to 5000 characters. If conversion throws, BodyInk is left unset.
				Try
					Dim body As String = GetBodyInkString_FromBodyInk(BodyInk)
					If body.Length = 0 Then body = Me.Body
					If body.Length > 5000 Then body = body.Substring(0, 5000)
					app.BodyInk = GetBodyInk(body)
				Catch ex As Exception
				End Try

				app.ReminderSet = ReminderSet
				app.ReminderMinutesBeforeStart = ReminderMinutesBeforeStart
				app.ReminderSound = ReminderSound
				app.ReminderSoundFile = ReminderSoundfile
				app.Categories = Categories
				app.Sensitivity = Sensitivity
				app.BusyStatus = BusyStatus
				' Reminder dialog, LED, repeat and vibrate are not stored in the XML and are
				' always switched off on restore.
				app.ReminderDialog = False
				app.ReminderLed = False
				app.ReminderRepeat = False
				app.ReminderVibrate = False
				' Recipients are added only for timed appointments, which matches AddAppointment
				' writing them only in that case.
				If Not AllDayEvent Then
					Dim recp As Recipient
					For Each recp In Recipients
						app.Recipients.Add(recp)
					Next
				End If
				app.AllDayEvent = AllDayEvent
				' Non-recurring items, and occurrences filled as exceptions, get Start and End
				' directly; all-day items are cut to whole dates.
				If RecurrencePattern Is Nothing Or IsException Then
					If Not AllDayEvent Then
						app.Start = Start
						app.End = [End]
					Else
						app.Start = Start.Date
						app.End = [End].Date
					End If
				Else
					' The type and NoEndDate are set before the type-dependent fields. Timed
					' series take the start date, start time and duration from the pattern, while
					' all-day series take Duration from the appointment-level DurationMinutes.
					app.RecurrencePattern.RecurrenceType = RecurrencePattern.RecType
					app.RecurrencePattern.NoEndDate = RecurrencePattern.NoEndDate
					Fill_TypeDependentInfos(app)
					If Not AllDayEvent Then
						app.RecurrencePattern.PatternStartDate = RecurrencePattern.PatternStart.Date
						If Not RecurrencePattern.NoEndDate Then
							app.RecurrencePattern.PatternEndDate = RecurrencePattern.PatternEndDate
						End If
						app.RecurrencePattern.PatternStartTime = RecurrencePattern.PatternStart
						app.RecurrencePattern.Duration = RecurrencePattern.Duration
					Else
						app.Duration = Duration
						app.RecurrencePattern.PatternStartDate = RecurrencePattern.PatternStart.Date
						If Not RecurrencePattern.NoEndDate Then
							app.RecurrencePattern.PatternEndDate = RecurrencePattern.PatternEndDate
						End If
					End If
					app.Update()
					' Each exception's occurrence is located by its original date, plus the
					' pattern start time for timed series; for example, date D with PatternStart
					' at 09:30 looks up D at 09:30. If GetOccurrence throws or returns Nothing,
					' the exception is skipped.
					Dim exc As MyRecurrenceException, app2 As Appointment, date_exc As Date
					For Each exc In RecurrencePattern.Exceptions
						app2 = Nothing
						date_exc = exc.OriginalDate.Date
						If Not AllDayEvent Then
							date_exc = date_exc.Add(RecurrencePattern.PatternStart.TimeOfDay)
						End If
						Try
							app2 = app.RecurrencePattern.GetOccurrence(date_exc)
						Catch ex As Exception

						End Try
						If app2 Is Nothing Then
							' No occurrence on that date; the exception is skipped.
						ElseIf exc.Deleted Then
							app2.Delete()
						Else
							exc.App.FillAppointment(app2, True)
							app2.Update()
						End If
					Next
				End If
			End Sub
			''' <summary>
			''' Mirrors AddTypeDependentInfos, setting only the fields that type uses; for example,
			''' a Week pattern gets Interval and DaysOfWeekMask.
			''' </summary>
			Private Sub Fill_TypeDependentInfos(ByRef app_new As Appointment)
				Dim app_old As MyReccurrencePattern = RecurrencePattern
				Dim pattern_new As AppointmentRecurrence = app_new.RecurrencePattern

				Select Case app_old.RecType
					Case RecurrenceType.Year, RecurrenceType.YearNth
						'nothing to do
					Case Else
						pattern_new.Interval = app_old.Interval
				End Select
				If (app_old.RecType = RecurrenceType.Year) Or (app_old.RecType = RecurrenceType.YearNth) Then
					pattern_new.MonthOfYear = app_old.MonthOfYear
				End If
				If (app_old.RecType = RecurrenceType.Month) Or (app_old.RecType = RecurrenceType.Year) Then
					pattern_new.DayOfMonth = app_old.DayOfMonth
				End If
				If (app_old.RecType = RecurrenceType.MonthNth) Or (app_old.RecType = RecurrenceType.YearNth) Then
					pattern_new.Instance = app_old.Instance
				End If
				If (app_old.RecType = RecurrenceType.Week) Or (app_old.RecType = RecurrenceType.MonthNth) Or (app_old.RecType = RecurrenceType.YearNth) Then
					pattern_new.DaysOfWeekMask = app_old.DaysOfWeekMask
				End If
			End Sub
		End Class

		''' <summary>
		''' class to save recurring Appointments
		''' </summary>
		''' <remarks></remarks>
		Private Class MyReccurrencePattern
			''' <summary>
			''' Defaults apply to any element missing from the file.
			''' </summary>
			Public RecType As RecurrenceType = RecurrenceType.Week
			Public Instance As WeekOfMonth = WeekOfMonth.First
			Public Interval As Integer = 1
			Public DaysOfWeekMask As DaysOfWeek = DaysOfWeek.Monday
			Public DayOfMonth As Integer = 1
			Public MonthOfYear As Month = Month.January
			Public PatternStart As System.DateTime = System.DateTime.MinValue
			Public PatternEndDate As System.DateTime = System.DateTime.MinValue
			Public Duration As TimeSpan = TimeSpan.MinValue
			Public NoEndDate As Boolean = False
			Public Occurrences As Integer = 10
			Public Exceptions As New ArrayList
		End Class

		''' <summary>
		''' Class for saving the exceptions of recurring appointments
		''' </summary>
		''' <remarks></remarks>
		Private Class MyRecurrenceException
			''' <summary>
			''' App stays Nothing for deleted occurrences, because the writer nests no Appointment
			''' element for them.
			''' </summary>
			Public OriginalDate As Date = System.DateTime.MinValue
			Public Deleted As Boolean = False
			Public App As MyApp = Nothing
		End Class
#End Region

#Region "Reading"
		''' <summary>
		''' Reads the direct children only. Unknown element names are ignored, and a repeated
		''' element overwrites the earlier value. BodyInk is decoded from hex to text, limited to
		''' 5000 characters and re-encoded; if that fails or gives empty text, BodyInk stays empty
		''' and FillAppointment falls back to Body.
		''' </summary>
		Private Shared Function ReadMyApp(ByVal AppXML As Xml.XmlElement) As MyApp
			Dim app As New MyApp
			For Each child As Xml.XmlElement In AppXML
				Select Case child.Name
					Case "Subject"
						app.Subject = child.InnerText
					Case "Location"
						app.Location = child.InnerText
					Case "Body"
						app.Body = child.InnerText
					Case "BodyInk"
						Try
							Dim bi As String = GetBodyInkString_FromHex(child.InnerText)
							If bi.Length > 5000 Then bi = bi.Substring(0, 5000)
							If bi.Length > 0 Then
								app.BodyInk = GetBodyInk(bi)
							End If
						Catch ex As Exception
						End Try
					Case "Reminder"
						GetReminder(child.InnerText, app)
					Case "Start"
						app.Start = GetDate(child.InnerText)
					Case "End"
						app.End = GetDate(child.InnerText)
					Case "Sensitivity"
						app.Sensitivity = GetSensitivity(child.InnerText)
					Case "BusyStatus"
						app.BusyStatus = GetBusyStatus(child.InnerText)
					Case "AllDayEvent"
						app.AllDayEvent = (child.InnerText = "true")
					Case "DurationMinutes"
						app.Duration = TimeSpan.FromMinutes(Convert.ToDouble(GetLong(child.InnerText)))
					Case "AppointmentRecurrence"
						app.RecurrencePattern = ReadRecurrencePattern(child)
					Case "Categories"
						app.Categories = child.InnerText
					Case Else
						If (child.Name.StartsWith("recipient_")) Then
							app.Recipients.Add(GetRecipient(child))
						End If
				End Select
			Next
			Return app
		End Function

		''' <summary>
		''' The text must split into exactly four parts, otherwise every reminder field keeps its
		''' default. A non-numeric minute count leaves 0 while the other three fields are still set.
		''' </summary>
		Private Shared Sub GetReminder(ByVal txt As String, ByRef app As MyApp)
			Dim sp() As String = txt.Split(","c)
			If (sp.GetUpperBound(0) <> 3) Then Exit Sub
			app.ReminderSet = sp(0) = "true"
			Try
				app.ReminderMinutesBeforeStart = Convert.ToInt32(sp(1))
			Catch ex As Exception
			End Try
			app.ReminderSound = sp(2) = "true"
			app.ReminderSoundfile = sp(3)
		End Sub

		''' <summary>
		''' Reads fixed positions of "yyyy-MM-dd HH:mm". Text shorter than 10 characters, or an
		''' invalid date part, gives DateTime.MinValue. Text shorter than 16 characters gives the
		''' date at midnight. A bad time part keeps the date alone, because retval already holds it.
		''' </summary>
		Private Shared Function GetDate(ByVal txt As String) As System.DateTime
			Dim retval As System.DateTime = System.DateTime.MinValue
			If txt.Length < 10 Then Return retval
			Dim y As Integer, mon As Integer, d As Integer, h As Integer, mins As Integer
			Try
				y = Convert.ToInt32(txt.Substring(0, 4))
				mon = Convert.ToInt32(txt.Substring(5, 2))
				d = Convert.ToInt32(txt.Substring(8, 2))
				retval = New System.DateTime(y, mon, d)
			Catch ex As Exception
				Return retval
			End Try
			If txt.Length < 16 Then Return retval

			Try
				h = Convert.ToInt32(txt.Substring(11, 2))
				mins = Convert.ToInt32(txt.Substring(14, 2))
				retval = retval.Date.AddHours(h).AddMinutes(mins)
			Catch ex As Exception
				Return retval
			End Try

			Return retval
		End Function

		''' <summary>
		''' A non-numeric value gives Normal. A number is cast to the enum unchecked.
		''' </summary>
		Private Shared Function GetSensitivity(ByVal txt As String) As Sensitivity
			Dim retval As Sensitivity = Sensitivity.Normal
			Dim i As Integer = 0
			Try
				i = Integer.Parse(txt)
				retval = CType(i, Sensitivity)
			Catch ex As Exception
				retval = Sensitivity.Normal
			End Try
			Return retval
		End Function
		''' <summary>
		''' A non-numeric value gives Busy, the same default the writer omits.
		''' </summary>
		Private Shared Function GetBusyStatus(ByVal txt As String) As BusyStatus
			Dim retval As BusyStatus = BusyStatus.Busy
			Try
				Dim i As Integer = Integer.Parse(txt)
				retval = CType(i, BusyStatus)
			Catch ex As Exception
				retval = BusyStatus.Busy
			End Try
			Return retval
		End Function
		''' <summary>
		''' Unparsable text gives 0, so a DurationMinutes of "abc" becomes a zero duration and a
		''' RecurrenceType of "abc" becomes enum value 0.
		''' </summary>
		Private Shared Function GetLong(ByVal txt As String) As Long
			Dim retval As Long
			Try
				retval = Long.Parse(txt)
			Catch ex As Exception
				retval = 0
			End Try
			Return retval
		End Function

		''' <summary>
		''' Element names are compared case-insensitively. A missing Name or Address stays an empty
		''' string.
		''' </summary>
		Private Shared Function GetRecipient(ByVal RecipientXML As Xml.XmlElement) As Recipient
			Dim Name As String = ""
			Dim Address As String = ""

			For Each child As Xml.XmlElement In RecipientXML.ChildNodes
				Select Case child.Name.ToLower
					Case "Name".ToLower
						Name = child.Innertext
					Case "Address".ToLower
						Address = child.Innertext
				End Select
			Next

			Return New Recipient(Name, Address)
		End Function
		''' <summary>
		''' Each value goes through GetLong and is cast to its field type, and missing elements keep
		''' the class defaults. The Exceptions element is handed to ReadExceptions.
		''' </summary>
		Private Shared Function ReadRecurrencePattern(ByVal RecPatternXML As Xml.XmlElement) As MyReccurrencePattern
			Dim rp As New MyReccurrencePattern
			For Each child As Xml.XmlElement In RecPatternXML
				Select Case child.Name
					Case "RecurrenceType"
						rp.RecType = CType(GetLong(child.InnerText), RecurrenceType)
					Case "Instance"
						rp.Instance = CType(GetLong(child.InnerText), WeekOfMonth)
					Case "Interval"
						rp.Interval = CType(GetLong(child.InnerText), Integer)
					Case "DaysOfWeekMask"
						rp.DaysOfWeekMask = CType(GetLong(child.InnerText), DaysOfWeek)
					Case "DayOfMonth"
						rp.DayOfMonth = CType(GetLong(child.InnerText), Integer)
					Case "MonthOfYear"
						rp.MonthOfYear = CType(GetLong(child.InnerText), Month)
					Case "PatternStart"
						rp.PatternStart = GetDate(child.InnerText)
					Case "PatternEndDate"
						rp.PatternEndDate = GetDate(child.InnerText)
					Case "DurationMinutes"
						rp.Duration = TimeSpan.FromMinutes(Convert.ToDouble(GetLong(child.InnerText)))
					Case "NoEndDate"
						rp.NoEndDate = child.InnerText = "true"
					Case "Occurrences"
						rp.Occurrences = CType(GetLong(child.InnerText), Integer)
					Case "Exceptions"
						ReadExceptions(child, rp)
				End Select
			Next
			Return rp
		End Function

		''' <summary>
		''' Only children whose names start with "Exc_" are read, and each adds one entry.
		''' OriginalDate stays DateTime.MinValue when its element is missing, and App stays Nothing
		''' when no Appointment element is present.
		''' </summary>
		Private Shared Sub ReadExceptions(ByVal ExcXML As Xml.XmlElement, ByRef RecPattern As MyReccurrencePattern)
			For Each child As Xml.XmlElement In ExcXML
				If child.Name.StartsWith("Exc_") Then
					Dim exc As New MyRecurrenceException
					For Each child2 As Xml.XmlElement In child
						Select Case child2.Name
							Case "OriginalDate"
								exc.OriginalDate = GetDate(child2.InnerText)
							Case "Deleted"
								exc.Deleted = child2.InnerText = "true"
							Case "Appointment"
								exc.App = ReadMyApp(child2)
						End Select
					Next
					RecPattern.Exceptions.Add(exc)
				End If
			Next
		End Sub
#End Region
	End Class

End Class
End Namespace
