' Lets the user choose which calendar fields are shown, and in what order, for four outputs:
' appointments in braille, appointments in speech, dates in braille and dates in speech. It also
' builds the output strings for those four outputs. Each choice is stored as a comma-separated
' list of enCalOutType names, where a trailing " h" marks a hidden field, and MyNew parses these
' into four ArrayLists of clsViewItem. init copies one list into the shared List that the list box
' edits, and the move, show and hide commands keep visible items ahead of hidden ones. SaveAndExit
' writes List back and saves the settings, Cancel rebuilds all lists from the stored settings, and
' both raise done. BrlString and SpeechString walk the visible items of the matching list to
' compose text for a date or an appointment occurrence.
Imports Pronto
Imports ProntoLib
Public Class ShownParameters

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

    ''' <summary>
    ''' Holds the default, localizable texts: the four default view-item strings, the short braille
    ''' markers, the spoken phrases and the display names shown in the list box. MyNew passes an
    ''' instance to LocalizeStrings before anything else reads it.
    ''' </summary>
    Private Class ShownParameters_Strings
        ''' <summary>
        ''' Format used by every view-item string: enCalOutType member names separated by commas
        ''' with no spaces, each optionally followed by " h" to mark it hidden. FillItemList
        ''' compares names exactly, so a space after a comma would leave that entry unmatched and
        ''' drop it.
        ''' </summary>
        Public ViewItems_AppBrl As String = "ShownDayOfWeek,ShownDate,ShownTime,ShownWeek,Subject,StartTimeDate,EndTimeDate,Location,IsRecurring h,IsException h,IsContinuation h,AlarmSet h,HasNote h,HasCategory h,IsPrivate h,BusyStatus h"
        Public ViewItems_AppSpeech As String = "ShownDayOfWeek,ShownDate,ShownTime,ShownWeek,Subject,StartTimeDate,EndTimeDate,Location,IsRecurring h,IsException h,IsContinuation h,AlarmSet h,HasNote h,HasCategory h,IsPrivate h,BusyStatus h"
        Public ViewItems_DateBrl As String = "ShownDayOfWeek,ShownDate,ShownWeek"
        Public ViewItems_DateSpeech As String = "ShownDayOfWeek,ShownDate,ShownWeek"

        ''' <summary>
        ''' Braille texts are compact: markers of one or two characters are appended directly, and
        ''' the week word is joined to its number with no space.
        ''' </summary>
        Public Brl_WeekOfYear As String = "week"
        Public Brl_IsRecurring As String = "*"
        Public Brl_IsContinuation As String = ">"
        Public Brl_IsException As String = "x"
        Public Brl_AlarmSet As String = "A"
        Public Brl_HasNote As String = "N"
        Public Brl_AllDay As String = "ad"
        Public Brl_HasCategory As String = "C"
        Public Brl_IsPrivate As String = "P"
        Public Brl_BusyStatus_Free As String = "F"
        Public Brl_BusyStatus_Tentative As String = "T"
        Public Brl_BusyStatus_Busy As String = "B"
        Public Brl_BusyStatus_OutOfOffice As String = "O"

        ''' <summary>
        ''' Spoken texts are joined with spaces inside an item, and SpeechString separates items
        ''' with commas.
        ''' </summary>
        Public Sp_WeekOfYear As String = "week"
        Public Sp_Starts As String = "starts"
        Public Sp_Ends As String = "ends"
        Public Sp_time_ON_date As String = "on"
        Public Sp_IsRecurring As String = "recurring"
        Public Sp_IsContinuation As String = "continuation"
        Public Sp_IsException As String = "exception"
        Public Sp_AlarmSet As String = "Alarm set"
        Public Sp_HasNote As String = "Note available"
        Public Sp_AllDay As String = "allday"
        Public Sp_HasCategory As String = "category available"
        Public Sp_IsPrivate As String = "private"
        Public Sp_BusyStatus_Free As String = "free"
        Public Sp_BusyStatus_Tentative As String = "tentative"
        Public Sp_BusyStatus_Busy As String = "busy"
        Public Sp_BusyStatus_OutOfOffice As String = "out of office"

        Public Item_ShownDayOfWeek As String = "shown day of week"
        Public Item_ShownDate As String = "shown date"
        Public Item_ShownTime As String = "shown time"
        Public Item_ShownWeek As String = "shown week"
        Public Item_Subject As String = "subject"
        Public Item_StartTimeDate As String = "start"
        Public Item_EndTimeDate As String = "end"
        Public Item_Location As String = "location"
        Public Item_BusyStatus As String = "busy status"
        Public Item_IsRecurring As String = "IsRecurring"
        Public Item_IsContinuation As String = "IsContinuation"
        Public Item_IsException As String = "IsException"
        Public Item_AlarmSet As String = "alarm set"
        Public Item_HasNote As String = "HasNote"
        Public Item_HasCategory As String = "HasCategory"
        Public Item_IsPrivate As String = "IsPrivate"
        ''' <summary>
        ''' Display name per output type, indexed by the enCalOutType value; its slots 0 to 16 match
        ''' the range FillItemList searches.
        ''' </summary>
        Friend ItemName(16) As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Must run after LocalizeStrings so the array picks up the localized Item_ texts rather
        ''' than the defaults. NumOfDay gets an empty name.
        ''' </summary>
        Public Sub InitStringArray()
            ItemName(enCalOutType.ShownDayOfWeek) = Item_ShownDayOfWeek
            ItemName(enCalOutType.ShownDate) = Item_ShownDate
            ItemName(enCalOutType.ShownTime) = Item_ShownTime
            ItemName(enCalOutType.ShownWeek) = Item_ShownWeek
            ItemName(enCalOutType.Subject) = Item_Subject
            ItemName(enCalOutType.StartTimeDate) = Item_StartTimeDate
            ItemName(enCalOutType.EndTimeDate) = Item_EndTimeDate
            ItemName(enCalOutType.Location) = Item_Location
            ItemName(enCalOutType.BusyStatus) = Item_BusyStatus
            ItemName(enCalOutType.IsRecurring) = Item_IsRecurring
            ItemName(enCalOutType.IsContinuation) = Item_IsContinuation
            ItemName(enCalOutType.IsException) = Item_IsException
            ItemName(enCalOutType.AlarmSet) = Item_AlarmSet
            ItemName(enCalOutType.NumOfDay) = ""
            ItemName(enCalOutType.HasNote) = Item_HasNote
            ItemName(enCalOutType.HasCategory) = Item_HasCategory
            ItemName(enCalOutType.IsPrivate) = Item_IsPrivate
        End Sub
    End Class
    Private str As ShownParameters_Strings

    ''' <summary>
    ''' The four persisted view-item strings, one per list type, read and written through FormReader
    ''' under Calendar.xml.
    ''' </summary>
    Private Class ShownParametersUserSettings
        Public AppointmentsBraille As String
        Public AppointmentsSpeech As String
        Public DateBraille As String
        Public DateSpeech As String
        ''' <summary>
        ''' Seeds every field with the default view-item strings, so the object starts from defaults
        ''' before ReadUserData is called on it.
        ''' </summary>
        Friend Sub New(ByVal str As ShownParameters_Strings)
            AppointmentsBraille = str.ViewItems_AppBrl
            AppointmentsSpeech = str.ViewItems_AppSpeech
            DateBraille = str.ViewItems_DateBrl
            DateSpeech = str.ViewItems_DateSpeech
        End Sub
    End Class
    Private sett As ShownParametersUserSettings

    ''' <summary>
    ''' Parsed item lists for the four outputs. They drive BrlStr and SpeechString and are replaced
    ''' by SaveAndExit, PrepareLists and FillListsDefault.
    ''' </summary>
    Dim Appointments_braille As ArrayList
    Dim Appointments_speech As ArrayList
    Dim Date_braille As ArrayList
    Dim Date_speech As ArrayList
    ''' <summary>
    ''' Working copy that the list box shows and that the move, show and hide commands edit. It is
    ''' Shared, so every instance of the form uses the same list; init sets it and SaveAndExit and
    ''' Cancel clear it.
    ''' </summary>
    Friend Shared List As ArrayList
    Enum enListType
        Appointments_braille
        Appointments_speech
        Date_braille
        Date_speech
    End Enum
    ''' <summary>
    ''' List type currently being edited, set by init and read by SetToDefaults and SaveAndExit to
    ''' know where the working copy belongs.
    ''' </summary>
    Dim ActualType As enListType

#Region " events "
    ''' <summary>
    ''' Raised by SaveAndExit with OK and by Cancel with Cancel; the button handlers raise it rather
    ''' than closing the form.
    ''' </summary>
    Public Event done(ByVal result As DialogResult)
#End Region

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Order matters: strings are localized before InitStringArray so item names come out
    ''' localized. sett is built from the localized defaults before stored user data is read into
    ''' it, and PrepareLists parses sett only after that read.
    ''' </summary>
    Private Sub MyNew()
        str = New ShownParameters_Strings
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
            .LocalizeStrings(str, "Calendar.xml", "")
            str.InitStringArray()
        End With

        sett = New ShownParametersUserSettings(str)
        FormReader.ReadUserData(sett, "Calendar.xml", "")
        PrepareLists()
    End Sub

    ''' <summary>
    ''' Prepares the dialog to edit one list: the chosen list is copied into List and shown with its
    ''' first entry selected. The chosen list must therefore hold at least one item, or List.Item(0)
    ''' throws.
    ''' </summary>
    Public Sub init(ByVal type As enListType)
        Select Case type
            Case enListType.Appointments_braille
                ' ArrayList.Clone is shallow, so List and the source list share the same
                ' clsViewItem objects. A visibility change made in the dialog also reaches the
                ' source item until SaveAndExit or Cancel replaces the lists.
                copyList(Appointments_braille)
            Case enListType.Appointments_speech
                copyList(Appointments_speech)
            Case enListType.Date_braille
                copyList(Date_braille)
            Case enListType.Date_speech
                copyList(Date_speech)
        End Select
        ActualType = type
        update_listbox(List.Item(0))
        LB_ShownParameters.Focus()
    End Sub

    ''' <summary>
    ''' Resets all four lists and the stored settings to the defaults and writes them at once,
    ''' unlike the menu command, which only resets the list being edited.
    ''' </summary>
    Public Sub SetAllToDefaults()
        FillListsDefault()
    End Sub

    ''' <summary>
    ''' A missing occurrence selects the date-only list. Otherwise the appointment list is used, and
    ''' ShownDateTime is the day the occurrence is shown under.
    ''' </summary>
    Public Function SpeechString(ByVal ShownDateTime As Date, ByVal ShownOcc As Cal.Occ) As String
        If ShownOcc Is Nothing Then
            Return SpeechString(ShownDateTime)
        Else
            Return SpeechString(ShownOcc, ShownDateTime)
        End If
    End Function
    ''' <summary>
    ''' Same dispatch as SpeechString, producing the braille form.
    ''' </summary>
    Public Function BrlString(ByVal ShownDateTime As Date, ByVal ShownOcc As Cal.Occ) As String
        If ShownOcc Is Nothing Then
            Return BrlStr(ShownDateTime)
        Else
            Return BrlStr(ShownOcc, ShownDateTime)
        End If
    End Function

#Region "Menu"
    Private Sub MenuMoveLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveLeft.Click
        ItemMoveLeft()
    End Sub
    Private Sub MenuMoveRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveRight.Click
        ItemMoveRight()
    End Sub
    Private Sub MenuMoveToBeginning_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveToBeginning.Click
        ItemMoveToBeginning()
    End Sub
    Private Sub MenuMoveToEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveToEnd.Click
        ItemMoveToEnd()
    End Sub
    ''' <summary>
    ''' 1 shows and 2 hides; ItemToggleVisible ignores the call when the item is already in that
    ''' state.
    ''' </summary>
    Private Sub MI_Show_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Show.Click
        ItemToggleVisible(1)
    End Sub
    Private Sub MI_Hide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Hide.Click
        ItemToggleVisible(2)
    End Sub
    Private Sub MenuSetDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SetToDefaults.Click
        SetToDefaults()
    End Sub
#End Region

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Cancel()
    End Sub
    ''' <summary>
    ''' Enables only the menu command that changes the selected item's current state, so Show is
    ''' offered for hidden items and Hide for visible ones.
    ''' </summary>
    Private Sub LB_ShownParameters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_ShownParameters.SelectedIndexChanged
        Dim item As clsViewItem = Nothing
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            If CType(LB_ShownParameters.SelectedItem, clsViewItem).visible Then
                MI_Hide.Enabled = True
                MI_Show.Enabled = False
            Else
                MI_Hide.Enabled = False
                MI_Show.Enabled = True
            End If
        End If
    End Sub

#Region "ListHandling"

    ''' <summary>
    ''' Rebuilds all four lists from the current settings strings; Cancel relies on this to discard
    ''' edits.
    ''' </summary>
    Private Sub PrepareLists()
        Appointments_braille = New ArrayList
        FillItemList(Appointments_braille, sett.AppointmentsBraille)
        Appointments_speech = New ArrayList
        FillItemList(Appointments_speech, sett.AppointmentsSpeech)
        Date_braille = New ArrayList
        FillItemList(Date_braille, sett.DateBraille)
        Date_speech = New ArrayList
        FillItemList(Date_speech, sett.DateSpeech)
    End Sub
    ''' <summary>
    ''' Composes the braille line for one occurrence by walking the visible items of
    ''' Appointments_braille in order and joining their texts with single spaces. Flag items add
    ''' their marker only when the flag is set. The space is appended only if the text does not
    ''' already end with one, so an unset flag leaves no extra gap, and the final space is trimmed.
    ''' </summary>
    Private Function BrlStr(ByVal Occ As Cal.Occ, ByVal ShownDateTime As Date) As String
        Dim l As String = ""
        Dim lasttype As enCalOutType = enCalOutType.noType
        Dim cic_local As Globalization.CultureInfo = Strings.MyCultureInfo
        Dim app As Cal.App = Occ.app
        For Each lvi As clsViewItem In Appointments_braille
            If lvi.visible Then
                Dim dt As Date
                Dim s2 As String
                Select Case lvi.type
                    ' AbbreviatedDayNames is indexed by DayOfWeek, where Sunday is 0, in the
                    ' culture from Strings.MyCultureInfo.
                    Case enCalOutType.ShownDayOfWeek : l &= cic_local.DateTimeFormat.AbbreviatedDayNames(ShownDateTime.DayOfWeek)
                    Case enCalOutType.ShownDate : l &= Date2BrlStr(ShownDateTime)
                    Case enCalOutType.ShownTime : l &= Time2BrlStr(ShownDateTime)
                    Case enCalOutType.ShownWeek : l &= str.Brl_WeekOfYear & Cal.GetWeekOfYear(ShownDateTime, 0).ToString
                    Case enCalOutType.Subject : l &= app.Subject
                    Case enCalOutType.StartTimeDate
                        dt = Occ.OccStart
                        ' An all-day event shows the all-day marker instead of a time. The start
                        ' date is added after a slash only when it differs from the shown day, as
                        ' for an occurrence that began on an earlier day.
                        If app.AllDayEvent Then l &= str.Brl_AllDay Else l &= DateTime.Time2HMStr(dt)
                        If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then l &= "/" & DateTime.Date2Str(dt)
                    Case enCalOutType.EndTimeDate
                        dt = Occ.OccEnd
                        If app.AllDayEvent Then
                            s2 = ""
                            ' The stored end of an all-day event is treated as the day after its
                            ' last day, so one day is subtracted. An event shown on its last day
                            ' then gets no end text at all.
                            dt = dt.Date.AddDays(-1)
                        Else : s2 = DateTime.Time2HMStr(dt)
                        End If
                        If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then s2 &= "/" & DateTime.Date2Str(dt)
                        ' When the end directly follows the start, the output is the start text,
                        ' the separator space, then "- " and the end text. An empty end text adds
                        ' nothing, and when the end does not follow the start it stands alone.
                        If lasttype = enCalOutType.StartTimeDate And s2.Length > 0 Then l &= "- " & s2 Else l &= s2
                    Case enCalOutType.Location : l &= app.Location
                    Case enCalOutType.BusyStatus
                        Select Case app.BusyStatus
                            Case Cal.enBusyStatus.Free : l &= str.Brl_BusyStatus_Free
                            Case Cal.enBusyStatus.Tentative : l &= str.Brl_BusyStatus_Tentative
                            Case Cal.enBusyStatus.Busy : l &= str.Brl_BusyStatus_Busy
                            Case Cal.enBusyStatus.OutOfOffice : l &= str.Brl_BusyStatus_OutOfOffice
                        End Select
                    Case enCalOutType.IsRecurring : If app.IsRecurring Then l &= str.Brl_IsRecurring
                    Case enCalOutType.IsContinuation : If Occ.IsContinuation Then l &= str.Brl_IsContinuation
                    Case enCalOutType.IsException : If Occ.IsException Then l &= str.Brl_IsException
                    Case enCalOutType.AlarmSet : If app.ReminderSet Then l &= str.Brl_AlarmSet
                    Case enCalOutType.HasNote : If app.Body.Length > 0 Then l &= str.Brl_HasNote
                    Case enCalOutType.HasCategory : If app.Categories.Length > 0 Then l &= str.Brl_HasCategory
                    Case enCalOutType.IsPrivate : If app.Sensitivity = Cal.enSensitivity.Private Then l &= str.Brl_IsPrivate
                End Select
                ' lasttype is only updated for visible items, so it always names the previous
                ' visible item.
                lasttype = lvi.type
                If Not l.EndsWith(" ") Then l &= " "
            End If
        Next
        l = l.TrimEnd
        Return l
    End Function
    ''' <summary>
    ''' Builds the date-only braille text from the visible items of Date_braille, each followed by a
    ''' space, with the final space trimmed. Only the four date types produce text here.
    ''' </summary>
    Private Function BrlStr(ByVal ShownDateTime As Date) As String
        Dim l As String = ""
        Dim cic_local As Globalization.CultureInfo = Strings.MyCultureInfo
        For Each lvi As clsViewItem In Date_braille
            If lvi.visible Then
                Select Case lvi.type
                    Case enCalOutType.ShownDayOfWeek : l &= cic_local.DateTimeFormat.AbbreviatedDayNames(ShownDateTime.DayOfWeek)
                    Case enCalOutType.ShownDate : l &= Date2BrlStr(ShownDateTime)
                    Case enCalOutType.ShownTime : l &= Time2BrlStr(ShownDateTime)
                    Case enCalOutType.ShownWeek : l &= str.Brl_WeekOfYear & Cal.GetWeekOfYear(ShownDateTime, 0).ToString
                End Select
                l &= " "
            End If
        Next
        l = l.TrimEnd
        Return l
    End Function
    ''' <summary>
    ''' Spoken counterpart of BrlStr for an occurrence. Visible items are joined with ", ", full day
    ''' names and spoken date forms are used, and start and end become phrases built with the starts
    ''' and ends words.
    ''' </summary>
    Private Function SpeechString(ByVal occ As Cal.Occ, ByVal ShownDateTime As Date) As String
        Dim l As String = ""
        Dim lasttype As enCalOutType = enCalOutType.noType
        Dim cic_local As Globalization.CultureInfo = Strings.MyCultureInfo
        Dim app As Cal.App = occ.app
        For Each lvi As clsViewItem In Appointments_speech
            If lvi.visible Then
                Select Case lvi.type
                    Case enCalOutType.ShownDayOfWeek : l &= cic_local.DateTimeFormat.DayNames(ShownDateTime.DayOfWeek)
                    Case enCalOutType.ShownDate : l &= Date2SpeechStr(ShownDateTime)
                    Case enCalOutType.ShownTime : l &= Time2SpeechStr(ShownDateTime)
                    Case enCalOutType.ShownWeek : l &= str.Sp_WeekOfYear & " " & Cal.GetWeekOfYear(ShownDateTime, 0).ToString
                    Case enCalOutType.Subject : l &= app.Subject
                    Case enCalOutType.StartTimeDate
                        Dim dt As Date = occ.OccStart
                        If app.AllDayEvent Then
                            l &= str.Sp_AllDay
                            ' An all-day start is the all-day word alone when it begins on the
                            ' shown day. Otherwise the word is followed by the starts and on words
                            ' and the spoken start date.
                            If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then l &= " " & str.Sp_Starts & " " & str.Sp_time_ON_date & " " & Date2SpeechStr(dt)
                        Else
                            l &= str.Sp_Starts & " " & Time2SpeechStr(dt)
                            If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then l &= " " & str.Sp_time_ON_date & " " & Date2SpeechStr(dt)
                        End If
                    Case enCalOutType.EndTimeDate
                        Dim dt As Date = occ.OccEnd
                        If app.AllDayEvent Then
                            ' Same one-day correction as in BrlStr, so an all-day event whose last
                            ' day is the shown day says nothing for its end.
                            dt = dt.Date.AddDays(-1)
                            If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then l &= str.Sp_Ends & " " & str.Sp_time_ON_date & " " & Date2SpeechStr(dt)
                        Else
                            l &= str.Sp_Ends & " " & Time2SpeechStr(dt)
                            If dt.Date.CompareTo(ShownDateTime.Date) <> 0 Then l &= " " & str.Sp_time_ON_date & " " & Date2SpeechStr(dt)
                        End If
                    Case enCalOutType.Location : l &= app.Location
                    Case enCalOutType.BusyStatus
                        Select Case app.BusyStatus
                            Case Cal.enBusyStatus.Free : l &= str.Sp_BusyStatus_Free
                            Case Cal.enBusyStatus.Tentative : l &= str.Sp_BusyStatus_Tentative
                            Case Cal.enBusyStatus.Busy : l &= str.Sp_BusyStatus_Busy
                            Case Cal.enBusyStatus.OutOfOffice : l &= str.Sp_BusyStatus_OutOfOffice
                        End Select
                    Case enCalOutType.IsRecurring : If occ.app.IsRecurring Then l &= str.Sp_IsRecurring
                    Case enCalOutType.IsContinuation : If occ.IsContinuation Then l &= str.Sp_IsContinuation
                    Case enCalOutType.IsException : If occ.IsException Then l &= str.Sp_IsException
                    Case enCalOutType.AlarmSet : If app.ReminderSet Then l &= str.Sp_AlarmSet
                    Case enCalOutType.HasNote : If app.Body.Length > 0 Then l &= str.Sp_HasNote
                    Case enCalOutType.HasCategory : If app.Categories.Length > 0 Then l &= str.Sp_HasCategory
                    Case enCalOutType.IsPrivate : If app.Sensitivity = Cal.enSensitivity.Private Then l &= str.Sp_IsPrivate
                End Select
                lasttype = lvi.type
                ' The separator is added only if the text does not already end with one, so items
                ' that produce no text, such as an unset flag, are skipped in speech. The trailing
                ' separator is cut off after the loop.
                If Not l.EndsWith(", ") Then l &= ", "
            End If
        Next
        If l.EndsWith(", ") Then l = l.Substring(0, l.Length - 2)
        Return l
    End Function
    ''' <summary>
    ''' Spoken date text from the visible items of Date_speech, separated by commas.
    ''' </summary>
    Private Function SpeechString(ByVal ShownDateTime As Date) As String
        Dim l As String = ""
        Dim cic_local As Globalization.CultureInfo = Strings.MyCultureInfo
        For Each lvi As clsViewItem In Date_speech
            If lvi.visible Then
                Select Case lvi.type
                    Case enCalOutType.ShownDayOfWeek : l &= cic_local.DateTimeFormat.DayNames(ShownDateTime.DayOfWeek)
                    Case enCalOutType.ShownDate : l &= Date2SpeechStr(ShownDateTime)
                    Case enCalOutType.ShownTime : l &= Time2SpeechStr(ShownDateTime)
                    Case enCalOutType.ShownWeek : l &= str.Sp_WeekOfYear & " " & Cal.GetWeekOfYear(ShownDateTime, 0).ToString
                End Select
                l &= ", "
            End If
        Next
        If l.EndsWith(", ") Then l = l.Substring(0, l.Length - 2)
        Return l
    End Function

    ''' <summary>
    ''' Braille date as a two-digit day and two-digit month, adding the four-digit year only when it
    ''' differs from the year DateTime.GetLocalTime returns. The fifth of March in the current year
    ''' gives "05.03".
    ''' </summary>
    Private Function Date2BrlStr(ByVal d As Date) As String
        Dim r As String
        If d.Year <> DateTime.GetLocalTime.Year Then
            r = d.ToString("dd.MM.yyyy", Strings.MyCultureInfo.DateTimeFormat)
        Else
            r = d.ToString("dd.MM", Strings.MyCultureInfo.DateTimeFormat)
        End If
        Return r
    End Function
    Private Function Time2BrlStr(ByVal t As Date) As String
        Dim r As String = DateTime.Time2HMStr(t)
        Return r
    End Function
    ''' <summary>
    ''' Spoken date with the month name taken from Strings.MyCultureInfo; the year is added on the
    ''' same rule as in Date2BrlStr.
    ''' </summary>
    Private Function Date2SpeechStr(ByVal d As Date) As String
        Dim r As String
        If d.Year <> DateTime.GetLocalTime.Year Then
            r = d.ToString("dd. MMMM yyyy", Strings.MyCultureInfo.DateTimeFormat)
        Else
            r = d.ToString("dd. MMMM", Strings.MyCultureInfo.DateTimeFormat)
        End If
        Return r
    End Function
    Private Function Time2SpeechStr(ByVal t As Date) As String
        Dim r As String = DateTime.Time2HMStr(t)
        Return r
    End Function

    ''' <summary>
    ''' Replaces the working list with a shallow copy of l; the items themselves are not copied.
    ''' </summary>
    Private Sub copyList(ByVal l As ArrayList)
        List = Nothing
        List = l.Clone
    End Sub
    ''' <summary>
    ''' Serializes a list back to the settings format: the enum name, " h" for a hidden item, and a
    ''' comma after each entry. The result keeps its final comma, and FillItemList skips the empty
    ''' entry this produces when splitting, since no enum name is empty.
    ''' </summary>
    Private Function GetItemString(ByVal list As ArrayList) As String
        Dim s As String = ""
        For Each lvi As clsViewItem In list
            s &= CType(lvi.type, enCalOutType).ToString
            If Not lvi.visible Then s &= " h"
            s &= ","
        Next
        s.TrimEnd(CChar(","))
        Return s
    End Function
    ''' <summary>
    ''' Parses a settings string into clsViewItem entries in the string's order. In an entry such as
    ''' "IsRecurring h", " h" sits at index 11, so the item becomes hidden with the name
    ''' "IsRecurring". That name is compared with each enCalOutType value from 0 to 16, and the
    ''' first match is added with its localized display name; entries that match no value are
    ''' dropped.
    ''' </summary>
    Private Sub FillItemList(ByRef list As ArrayList, ByVal ItemString As String)
        list.Clear()
        Dim m As String
        For Each m In ItemString.Split(CChar(","))
            Dim idx As Integer = m.IndexOf(" h")
            Dim v As Boolean
            If idx > 0 Then
                v = False
                m = m.Substring(0, idx)
            Else
                v = True
            End If
            idx = 0
            Do
                If CType(idx, enCalOutType).ToString = m Then
                    list.Add(New clsViewItem(idx, str.ItemName(idx), v))
                    Exit Do
                End If
                idx += 1
            Loop While idx <= 16
        Next
    End Sub

    Private Sub FillListsDefault()
        Appointments_braille = New ArrayList
        FillItemList(Appointments_braille, str.ViewItems_AppBrl)
        Appointments_speech = New ArrayList
        FillItemList(Appointments_speech, str.ViewItems_AppSpeech)
        Date_braille = New ArrayList
        FillItemList(Date_braille, str.ViewItems_DateBrl)
        Date_speech = New ArrayList
        FillItemList(Date_speech, str.ViewItems_DateSpeech)
        ' The settings strings are reset as well, so the defaults persist when SaveUserSettings
        ' writes sett.
        sett.AppointmentsBraille = str.ViewItems_AppBrl
        sett.AppointmentsSpeech = str.ViewItems_AppSpeech
        sett.DateBraille = str.ViewItems_DateBrl
        sett.DateSpeech = str.ViewItems_DateSpeech
        SaveUserSettings()
    End Sub

    ''' <summary>
    ''' Resets only the working list for the type being edited. Nothing is stored until SaveAndExit,
    ''' and Cancel discards it.
    ''' </summary>
    Private Sub SetToDefaults()
        List = New ArrayList
        Select Case ActualType
            Case enListType.Appointments_braille
                FillItemList(List, str.ViewItems_AppBrl)
            Case enListType.Appointments_speech
                FillItemList(List, str.ViewItems_AppSpeech)
            Case enListType.Date_braille
                FillItemList(List, str.ViewItems_DateBrl)
            Case enListType.Date_speech
                FillItemList(List, str.ViewItems_DateSpeech)
        End Select
        update_listbox(Nothing)
    End Sub

    ''' <summary>
    ''' Clearing DataSource before reassigning it forces the list box to rebind, because an
    ''' ArrayList raises no change notifications when items are reordered. With no item given, the
    ''' first entry is selected, which requires a non-empty list.
    ''' </summary>
    Private Sub update_listbox(ByVal sel_item As clsViewItem)
        LB_ShownParameters.DataSource = Nothing
        LB_ShownParameters.DataSource = List
        If sel_item Is Nothing Then
            LB_ShownParameters.SelectedItem = LB_ShownParameters.Items.Item(0)
        Else
            LB_ShownParameters.SelectedItem = sel_item
        End If
    End Sub

    ''' <summary>
    ''' The commands keep visible items at the front of List and hidden items after them; moves act
    ''' only on visible items and keep them inside that front block.
    ''' </summary>
    Private Sub ItemMoveLeft()
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            Dim id As Integer = LB_ShownParameters.SelectedIndex
            If id >= 1 Then
                Dim actual_item As clsViewItem = LB_ShownParameters.SelectedItem
                If actual_item.visible Then
                    List.RemoveAt(id)
                    List.Insert(id - 1, actual_item)
                    update_listbox(actual_item)
                End If
            End If
        End If
    End Sub
    Private Sub ItemMoveRight()
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            Dim id As Integer = LB_ShownParameters.SelectedIndex
            ' The last visible index is VisibleItems() - 1, and an item there cannot move right,
            ' which stops it crossing into the hidden block. With 5 visible items, the item at
            ' index 4 stays put.
            If id < VisibleItems() - 1 Then
                Dim actual_item As clsViewItem = LB_ShownParameters.SelectedItem
                If actual_item.visible Then
                    List.RemoveAt(id)
                    List.Insert(id + 1, actual_item)
                    update_listbox(actual_item)
                End If
            End If
        End If
    End Sub
    Private Sub ItemMoveToBeginning()
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            Dim id As Integer = LB_ShownParameters.SelectedIndex
            If id >= 1 Then
                Dim actual_item As clsViewItem = LB_ShownParameters.SelectedItem
                If actual_item.visible Then
                    List.RemoveAt(id)
                    List.Insert(0, actual_item)
                    update_listbox(actual_item)
                End If
            End If
        End If
    End Sub
    Private Sub ItemMoveToEnd()
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            Dim id As Integer = LB_ShownParameters.SelectedIndex
            If id < VisibleItems() - 1 Then
                Dim actual_item As clsViewItem = LB_ShownParameters.SelectedItem
                If actual_item.visible Then
                    List.RemoveAt(id)
                    ' After RemoveAt, VisibleItems() no longer counts the moved item, so it
                    ' returns the index just past the other visible items. With 5 visible and the
                    ' item at index 1 moved, 4 remain and the item is inserted at 4, the last
                    ' visible slot.
                    List.Insert(VisibleItems(), actual_item)
                    update_listbox(actual_item)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the visible items. Given the ordering the move and toggle commands keep, this also
    ''' equals the index of the first hidden item.
    ''' </summary>
    Private Function VisibleItems() As Integer
        Dim Count As Integer = 0
        For Each lvi As clsViewItem In List
            If lvi.visible Then Count += 1
        Next
        Return Count
    End Function

    Private Sub ItemShow()
        ItemToggleVisible(1)
    End Sub
    Private Sub ItemHide()
        ItemToggleVisible(2)
    End Sub
    ''' <param name="type">Show if 1, hide if 2, toggle if 0</param>
    Private Sub ItemToggleVisible(Optional ByVal type As Integer = 0)
        If Not LB_ShownParameters.SelectedItem Is Nothing Then
            Dim actual_item As clsViewItem = LB_ShownParameters.SelectedItem
            ' Leaves when asked to show an already visible item or hide a hidden one; type 0
            ' always toggles.
            If (actual_item.visible And (type = 1)) Or (Not actual_item.visible And (type = 2)) Then Exit Sub
            Dim id As Integer = LB_ShownParameters.SelectedIndex
            If actual_item.visible Then
                ' Hiding moves the item to the very end of List, behind any hidden items.
                ' Selection then goes to the entry now at the old index, limited by the visible
                ' count and kept at least 0.
                List.Remove(actual_item)
                List.Add(actual_item)
                actual_item.visible = False
                If id > VisibleItems() Then id = VisibleItems() - 1
                If id < 0 Then id = 0
                actual_item = List.Item(id)
            Else
                List.Remove(actual_item)
                ' Showing inserts the item right after the visible block, so with 3 visible items
                ' it lands at index 3. VisibleItems() is evaluated before the flag is set, so it
                ' does not count the item itself.
                List.Insert(VisibleItems(), actual_item)
                actual_item.visible = True
            End If
            update_listbox(actual_item)
        End If
    End Sub

    ''' <summary>
    ''' sett is written as a whole, so all four strings are stored, not just the one being edited.
    ''' </summary>
    Private Sub SaveUserSettings()
        FormReader.WriteUserData(sett, "Calendar.xml", "")
    End Sub

    ''' <summary>
    ''' Makes the edited list the live list for ActualType, converts it into the settings string and
    ''' stores it. List is then cleared, leaving the edited list only in its own field.
    ''' </summary>
    Private Sub SaveAndExit()
        Select Case ActualType
            Case enListType.Appointments_braille
                Appointments_braille = List
                sett.AppointmentsBraille = GetItemString(Appointments_braille)
            Case enListType.Appointments_speech
                Appointments_speech = List
                sett.AppointmentsSpeech = GetItemString(Appointments_speech)
            Case enListType.Date_braille
                Date_braille = List
                sett.DateBraille = GetItemString(Date_braille)
            Case enListType.Date_speech
                Date_speech = List
                sett.DateSpeech = GetItemString(Date_speech)
        End Select
        SaveUserSettings()
        List = Nothing
        RaiseEvent done(DialogResult.OK)
    End Sub
    ''' <summary>
    ''' Discards edits by rebuilding all four lists from sett, which still holds the last saved
    ''' strings. This also undoes visibility changes that reached the shared clsViewItem objects.
    ''' </summary>
    Private Sub Cancel()
        List = Nothing
        PrepareLists()
        RaiseEvent done(DialogResult.Cancel)
    End Sub
#End Region

End Class
