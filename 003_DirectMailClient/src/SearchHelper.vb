<CLSCompliant(False)> _
Public Class SearchHelper

    ''' <summary>
    ''' Criteria are combined with AND, so the first criterion that fails returns False. A null
    ''' message, or a missing or empty criteria list, never matches.
    ''' </summary>
    Public Shared Function IsLocalMessageMatchingTheCriteria(ByVal oMailMessage As MailMessage, ByVal searchCriteria As SearchCriteriaList) As Boolean

        If oMailMessage Is Nothing Then
            Return False
        End If

        If searchCriteria Is Nothing OrElse searchCriteria.Count = 0 Then
            Return False
        End If

        ' Tags not listed below, and listed tags that have no check, are passed over and count as
        ' matching.
        For Each criteria As SearchCriterion In searchCriteria
            Select Case criteria.CriterionTag
                Case "ALL"
                    Continue For
                    'returns all messages matching the rest of the
                    'criteria. This should be the default.
                Case "TO"
                    ' Text checks are case-insensitive substring matches, so empty data matches
                    ' any value. The data string must not be Nothing, since ToLower is called on
                    ' it.
                    If oMailMessage.toField.ToLower.Contains(criteria.CriterionDataString.ToLower) = False Then
                        Return False
                    End If
                    'to area
                Case "FROM"
                    If oMailMessage.from.ToLower.Contains(criteria.CriterionDataString.ToLower) = False Then
                        Return False
                    End If
                    'from area
                Case "CC"
                    If oMailMessage.cc.ToLower.Contains(criteria.CriterionDataString.ToLower) = False Then
                        Return False
                    End If
                    'cc area
                Case "BCC"
                    If oMailMessage.bcc.ToLower.Contains(criteria.CriterionDataString.ToLower) = False Then
                        Return False
                    End If
                    'bcc area
                Case "SUBJECT"
                    If oMailMessage.subject.ToLower.Contains(criteria.CriterionDataString.ToLower) = False Then
                        Return False
                    End If
                    'Subject area
                Case "TEXT"

                    'Do not search in the Text

                    'body of the message
                Case "UNSEEN"
                    If oMailMessage.read Then
                        Return False
                    End If
                    'messages that have not been read
                Case "ANSWERED"
                    If oMailMessage.replied = False Then
                        Return False
                    End If
                    'messages that have been answered
                Case "UNANSWERED"
                    If oMailMessage.replied Then
                        Return False
                    End If

                    'messages that have not been answered
                Case "FORWARDED"
                    If oMailMessage.forwarded = False Then
                        Return False
                    End If
                    'messages that have been forwarded
                Case "DELETED" 'messages that have been deleted
                Case "UNDELETED" 'messages that have not been deleted
                Case "DRAFT" 'messages that have been flagged as draft
                Case "UNDRAFT" 'messages that have not been flagged as draft
                Case "FLAGGED" 'messages that have been flagged
                    If oMailMessage.marked = False Then
                        Return False
                    End If
                Case "UNFLAGGED" 'messages that have not been flagged
                    If oMailMessage.marked Then
                        Return False
                    End If
                Case "NEW" 'messages that are new 
                Case "OLD" 'messages that are old
                Case "RECENT" 'messages that are recent
                Case "SEEN" 'messages that are seen
                Case "ON", "SINCE", "BEFORE"
                    '	Search condition on date is given by a dd-mmm-yyyy format.
                    '	Some examples are as follows:
                    '	A typical date example is as follows:
                    '	"20-Sep-1982"
                    'A similar (but different) date is used when generating these
                    'dates. Its format is day-of-week, comma, space, date as
                    '	two decimal digits, space, month name, space, year as four 
                    'decimal digits, space, hour as two decimal digits, colon, 
                    '	minute as two decimal digits, colon, second as two decimal 
                    '	digits, space, and zone.
                    '	Some examples are as follows:
                    '	Fri, 24 Sep 1982 18:22:49 -0700 (PDT)
                    '	Wed, 22 Sep 1982 11:33:18 +0900 (JST)

                    Dim currentCriteriaDate As Date = Nothing

                    ' Date.Parse follows the device's current culture. A failed parse leaves the
                    ' value at Date.MinValue, which equals Nothing, so the next check treats it as
                    ' no match.
                    Try
                        currentCriteriaDate = Date.Parse(criteria.CriterionDataString)
                    Catch ex As Exception
                        'do nothing. Just keep it like blank
                    End Try

                    If currentCriteriaDate = Nothing Then
                        Return False
                    End If

                    Dim dateMailMessageDate As Date

                    dateMailMessageDate = oMailMessage.dateMsg

                    ' Only the calendar day is compared and the time of day is dropped. For
                    ' "20-Sep-1982", a message sent 20-Sep-1982 18:22 passes ON and SINCE but
                    ' fails BEFORE.
                    If criteria.CriterionTag = "ON" Then
                        If dateMailMessageDate.Date = currentCriteriaDate.Date Then
                            'now we are matching for day only.

                        Else
                            Return False
                        End If
                    ElseIf criteria.CriterionTag = "SINCE" Then
                        'date is after or on specified date
                        If dateMailMessageDate.Date > currentCriteriaDate.Date OrElse dateMailMessageDate.Date = currentCriteriaDate.Date Then
                        Else
                            Return False
                        End If
                    ElseIf criteria.CriterionTag = "BEFORE" Then
                        'Date is before specified date
                        If dateMailMessageDate.Date < currentCriteriaDate.Date Then
                        Else
                            Return False
                        End If
                    End If

            End Select
        Next

        'finally return true 
        Return True

    End Function

End Class
