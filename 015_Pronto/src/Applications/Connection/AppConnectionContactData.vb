' Sends a contact-data request to every delegate in a shared list and combines their results into
' one process state, returned by reference. RegisterContactData must add a handler before
' ContactData can reach one; if the list is empty, the caller gets PROCESSSTATE_NOONEREGISTER. All
' handlers write to the same ByRef state, so each one starts from the value the previous handler
' left.
#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Namespaces"

#End Region

Namespace Applications.Connection
Public Class AppConnectionContactData
#Region "Enum Declarations"
    ''' <summary>
    ''' These are the values that ContactData and the handlers write into the ByRef integer, and the
    ''' values callers compare it against.
    ''' </summary>
    Public Enum enConnectionProcessState
        PROCESSSTATE_NO = 0
        PROCESSSTATE_YES = 1
        PROCESSSTATE_NOONEREGISTER = 2
        PROCESSSTATE_UNKNOWN = 3
    End Enum
    Public Enum enContactDataTyp
        EMAIL_REQUEST_CONTACTDATA = 0
        EMAIL_ADDRESS_FIELD_TO = 1
        EMAIL_ADDRESS_FIELD_CC = 2
        EMAIL_ADDRESS_FIELD_BCC = 3
        EMAIL_ADDRESSES_FIELD_TO = 4
        EMAIL_ADDRESSES_FIELD_CC = 5
        EMAIL_ADDRESSES_FIELD_BCC = 6
        SHOW_CONTACTDATA_WITH_EMAILADDRESS = 7
        SHOW_CONTACTDATA_WITH_PHONENUMBER = 8
        REQUEST_CONTACTDATA_RECORD_WITH_EMAILADDRESS = 9
        CONTACTDATA_RECORD = 10
        GENERAL_REQUEST = 11
    End Enum

#End Region

#Region "Shared Variables"
    Public Const C_CONNECTION_CONTACTDATA_FIELD_TO As String = "TO"
    Public Const C_CONNECTION_CONTACTDATA_FIELD_CC As String = "CC"
    Public Const C_CONNECTION_CONTACTDATA_FIELD_BCC As String = "BCC"
    Public Const C_CONNECTION_CONTACTDATA_EMAIL As String = "EMAIL"

    ''' <summary>
    ''' Holds the registered Del_ContactData handlers for the whole process. RegisterContactData
    ''' skips duplicates, so each handler runs at most once per request.
    ''' </summary>
    Private Shared aryLiContactData As New ArrayList()
#End Region

#Region "Constructor"

#End Region

#Region "Methods"
    'to call the connection methods
    Public Shared Sub ContactData(ByVal strContactData As String, _
                                                 ByVal strShow As String, _
                                                 ByVal ContactDataTyp As Integer, _
                                                 ByRef intProcessState As Integer)
        Dim blFoundProcess As Boolean
        Dim ContactDataSub As Del_ContactData
        Try

            blFoundProcess = False

            'is any register?
            If aryLiContactData.Count = 0 Then
                intProcessState = enConnectionProcessState.PROCESSSTATE_NOONEREGISTER
                Exit Sub
            Else
                'so the startupvalue is wrong, when there are no connection
                'At least one register is rigister

                'Init the return value for all methods
                intProcessState = enConnectionProcessState.PROCESSSTATE_NO

                'call all
                For Each ContactDataSub In aryLiContactData
                    Try
                        ContactDataSub(strContactData, strShow, ContactDataTyp, intProcessState)
                    Catch
                        ' When a handler throws, the state becomes UNKNOWN, but the loop goes on
                        ' and the remaining handlers still run.
                        intProcessState = enConnectionProcessState.PROCESSSTATE_UNKNOWN
                    End Try

                    If intProcessState = enConnectionProcessState.PROCESSSTATE_YES Then
                        blFoundProcess = True
                    End If
                Next
            End If

            ' If no handler reported YES, the caller gets whatever value the last handler left.
            If blFoundProcess = True Then
                intProcessState = enConnectionProcessState.PROCESSSTATE_YES
            End If
        Catch ex As Exception
            intProcessState = enConnectionProcessState.PROCESSSTATE_UNKNOWN
        End Try
    End Sub

    'to manage the connection subs
    Public Shared Sub RegisterContactData(ByRef ContactDataAdr As Del_ContactData)
        Try
            ' Delegates compare equal when they have the same target and method, so registering
            ' the same method on the same object twice adds only one entry.
            If aryLiContactData.Contains(ContactDataAdr) = False Then
                aryLiContactData.Add(ContactDataAdr)
            End If
        Catch
        End Try
    End Sub

    Public Shared Sub UnregisterContactData(ByRef ContactDataAdr As Del_ContactData)
        Dim intC As Integer
        Try
            For intC = 0 To aryLiContactData.Count - 1
                ' Only the first equal entry is removed, and the method exits at once, so the loop
                ' never indexes past the shortened list. A Nothing argument removes nothing.
                If ContactDataAdr IsNot Nothing AndAlso ContactDataAdr.Equals(aryLiContactData(intC)) Then
                    aryLiContactData.RemoveAt(intC)

                    Exit Sub
                End If
            Next
        Catch
        End Try
    End Sub
#End Region

End Class
End Namespace
