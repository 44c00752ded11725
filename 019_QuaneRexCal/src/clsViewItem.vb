''' <summary>
''' Defines outcomes of an edit, the kinds of field an item can show, and an item pairing one kind
''' with its text. When visible, an item's string starts with its one-based position in
''' ShownParameters.List; when hidden, it is indented instead.
''' </summary>
Public Enum enCalEditResult
    save_new
    changed_existing
    cancel
End Enum
Public Enum enCalOutType
    ''' <summary>
    ''' With noType at -1, ShownDayOfWeek is 0 and the kinds count up to IsPrivate at 16, so max is
    ''' 17, the number of real kinds.
    ''' </summary>
    noType = -1
    ShownDayOfWeek
    ShownDate
    ShownTime
    ShownWeek
    Subject
    StartTimeDate
    EndTimeDate
    Location
    BusyStatus
    IsRecurring
    IsContinuation
    IsException
    AlarmSet
    NumOfDay
    HasNote
    HasCategory
    IsPrivate
    max
End Enum
Public Class clsViewItem
    Public type As enCalOutType
    Public text As String
    Public visible As Boolean
    Public Sub New(ByVal type As enCalOutType, ByVal txt As String, Optional ByVal visible As Boolean = True)
        With Me
            .type = type
            .text = txt
            .visible = visible
        End With
    End Sub
    Public Overrides Function toString() As String
        Dim ret As String
        If visible Then
            ret = (ShownParameters.List.IndexOf(Me) + 1).toString + " " + Me.text
        Else
            ret = "  " + Me.text
        End If
        Return ret
    End Function
End Class
