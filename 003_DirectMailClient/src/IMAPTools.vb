' Finds on the IMAP server the messages listed in a marked-messages XML file.
' ReturnAllFoundMarkedMessages reads that file from a rooted path on the current drive and deletes
' it, so each list is used once. It then resolves every entry through
' SearchForMessagesByMarkedMessageInfo, which searches by the Message-ID header and falls back to
' the stored sequence number. A private helper searches a semicolon-separated list of IDs. Each
' method returns Nothing when no ImapClient is given.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Collections.Generic
Imports Evvelio.Net.Mail.Imap

<CLSCompliant(False)>
Public Class ImapTools

    ''' <summary>
    '''Check the \MarkedMessagesList.xml file from the root of the storage exists. It is created after a delete messages or a copy/move messages operation
    ''' Return the marked messages from a folder
    ''' </summary>
    ''' <returns>True/False</returns>
    Public Shared Function ReturnAllFoundMarkedMessages(ByRef oImap As ImapClient) As List(Of MessageInfo)
        If oImap Is Nothing Then
            Return Nothing
        End If

        Dim oList As New List(Of MessageInfo)
        ' Nothing means no marked file existed, while an empty list means entries were read but
        ' none matched on the server.
        If File.Exists("\MarkedMessagesList.xml") = False Then
            Return Nothing
        End If

        Dim oMarkedMessageInfo As MarkedMessagesInfo = MarkedMessagesInfo.FromFile("\MarkedMessagesList.xml")
        ' The file is removed before the server is queried, so the same marks are not read again
        ' by a later call. A failed delete is only logged.
        Try
            File.Delete("\MarkedMessagesList.xml")
        Catch ex As Exception
            Dim exMessage(0 To 0) As Object
            exMessage(0) = ex.ToString
            LogEC.LogIt(exMessage)
        End Try

        If oMarkedMessageInfo Is Nothing Then
            Return Nothing
        End If

        For Each msgInfo As MarkedMessageInfo In oMarkedMessageInfo
            Dim oMailMessageInfo As Evvelio.Net.Mail.Imap.MessageInfo = SearchForMessagesByMarkedMessageInfo(msgInfo, oImap)
            If oMailMessageInfo IsNot Nothing Then
                oList.Add(oMailMessageInfo)
            End If
        Next

        Return oList
    End Function

    ''' <summary>
    ''' Find a message based on the MessageID and Sequence Number
    ''' </summary>
    ''' <param name="markedMsgInfo">The marked message info object</param>
    ''' <param name="oImap">The ImapClient object</param>
    ''' <returns>Evvelio.Net.Mail.Imap.MessageInfo object or NOTHING</returns>
    Public Shared Function SearchForMessagesByMarkedMessageInfo(ByVal markedMsgInfo As MarkedMessageInfo, ByRef oImap As ImapClient) As MessageInfo
        If oImap Is Nothing Then
            Return Nothing
        End If

        Dim oFoundMessagesbyMsgId As New List(Of MessageInfo)
        ' Both values are required because the final match compares the Message-ID and the
        ' sequence number together.
        If String.IsNullOrEmpty(markedMsgInfo.sMessageID) OrElse markedMsgInfo.iSequenceNumber = -1 Then
            Return Nothing
        End If

        oFoundMessagesbyMsgId.Clear()
        Dim oCriteria As New StringSearchCriteria("HEADER", "Message-ID " & Chr(34) & markedMsgInfo.sMessageID & Chr(34))
        oFoundMessagesbyMsgId = oImap.ListMessages(oCriteria)

        ' When the header search returns nothing, the messages are listed by the stored sequence
        ' number instead, converted to text for MessageSequence.
        If oFoundMessagesbyMsgId Is Nothing OrElse (oFoundMessagesbyMsgId.Count <= 0 AndAlso markedMsgInfo.iSequenceNumber <> -1) Then
            Dim oSeq As MessageSequence

            Dim sSeqNo As String = String.Empty
            Try
                sSeqNo = CStr(markedMsgInfo.iSequenceNumber)
            Catch ex As Exception
                Return Nothing
            End Try

            oSeq = New MessageSequence(sSeqNo)
            oFoundMessagesbyMsgId = oImap.ListMessages(oSeq)
        End If

        If oFoundMessagesbyMsgId Is Nothing Then
            Return Nothing
        End If

        If oFoundMessagesbyMsgId.Count > 0 Then
            For Each MsgInfo As MessageInfo In oFoundMessagesbyMsgId
                ' A candidate is returned only when both values match. For example, with ID
                ' "<a@b>" stored at sequence 5, a hit at sequence 9 with the same ID is skipped,
                ' and Nothing results if no candidate matches.
                If MsgInfo.Envelope.MessageID = markedMsgInfo.sMessageID AndAlso MsgInfo.SequenceNumber = markedMsgInfo.iSequenceNumber Then
                    Return MsgInfo
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Search for an email message/messages by MessageID
    ''' </summary>
    ''' <param name="msgIDs">Semicolon separated MessageIDs</param>
    ''' <param name="oImap">The ImapClient object</param>
    ''' <returns>Generic list of Evvelio.Net.Mail.Imap.MessageInfo</returns>
    Private Function sSearchForMessagesByMessageID(ByVal msgIDs As String,ByRef oImap As ImapClient) As List(Of MessageInfo)
        If oImap Is Nothing Then
            Return Nothing
        End If

        ' Empty pieces are skipped, so "a;;b;" runs two searches. A repeated ID adds its matches
        ' twice, and one Nothing from the server discards everything found so far.
        Dim Attr() As String = msgIDs.Split(";"c)
        Dim oFoundMessages As New List(Of MessageInfo)
        Dim oFoundMessagesbyMsgId As New List(Of MessageInfo)

        For Each sVal As String In Attr
            If String.IsNullOrEmpty(sVal) = False Then
                oFoundMessagesbyMsgId.Clear()
                Dim oCriteria As New StringSearchCriteria("HEADER", "Message-ID " & Chr(34) & sVal & Chr(34))
                oFoundMessagesbyMsgId = oImap.ListMessages(oCriteria)

                If oFoundMessagesbyMsgId Is Nothing Then
                    Return Nothing
                End If

                If oFoundMessagesbyMsgId.Count > 0 Then
                    oFoundMessages.AddRange(oFoundMessagesbyMsgId)
                End If
            End If
        Next

        Return oFoundMessages
    End Function

End Class
