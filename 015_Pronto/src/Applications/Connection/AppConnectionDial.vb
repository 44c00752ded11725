' Handles dial requests in one of two ways: it plays the number's DTMF tones itself, or it passes
' the request to handlers registered in a shared list. Type 3 plays the tones and reports YES
' without asking any handler. Every other type goes to the handlers in registration order until
' one reports YES. RegisterDial and UnregisterDial maintain the list, and GetRawDialPhoneNumber
' reduces a number to its digits plus an optional leading plus sign.
#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Namespaces"

#End Region

Namespace Applications.Connection
Public Class AppConnectionDial
#Region "Enum Declarations"
    Public Enum enConnectionProcessState
        PROCESSSTATE_NO = 0
        PROCESSSTATE_YES = 1
        PROCESSSTATE_NOONEREGISTER = 2
        PROCESSSTATE_UNKNOWN = 3
    End Enum
    ''' <summary>
    ''' Dial receives these values as a plain Integer. Only PHONE_PLAYDIALTONE (3) is handled here;
    ''' every other value goes to the handlers.
    ''' </summary>
    Public Enum enDialTyp
        PHONE_VOICE_DIALDIRECT = 0
        PHONE_VOICE = 1
        PHONE_SMS = 2
        PHONE_PLAYDIALTONE = 3
    End Enum

#End Region

#Region "Shared Variables"
    ''' <summary>
    ''' Holds the dial handlers in registration order. Duplicates are allowed, so a handler
    ''' registered twice runs twice for one Dial.
    ''' </summary>
    Private Shared aryLiDialer As New ArrayList()
#End Region

#Region "Methods"
    'to call the connection methods
    Public Shared Sub Dial(ByVal strPhoneNumber As String, _
                                                           ByVal strShow As String, _
                                                           ByVal DialTyp As Integer, _
                                                           ByRef intProcessState As Integer)
        Dim Dialer As Del_Dial

        ' The value 3 is enDialTyp.PHONE_PLAYDIALTONE. This path needs no registered handler and
        ' reports YES even when no tone file exists.
        If DialTyp = 3 Then
            PlayDialTone(strPhoneNumber)
            intProcessState = enConnectionProcessState.PROCESSSTATE_YES
            Exit Sub
        End If


        'is any register?
        If aryLiDialer.Count = 0 Then
            intProcessState = enConnectionProcessState.PROCESSSTATE_NOONEREGISTER
            Exit Sub
        Else
            'so the startupvalue is wrong, when there are no connection
            'At least one register is rigister
            'Init the return value for all methods
            intProcessState = enConnectionProcessState.PROCESSSTATE_NO

            'call all register subs
            For Each Dialer In aryLiDialer
                Try
                    ' All handlers share the ByRef state. The first handler that leaves YES ends
                    ' the loop, and later handlers are not called. If no handler leaves YES, the
                    ' caller gets the last handler's value, for example NO.
                    Dialer(strPhoneNumber, strShow, DialTyp, intProcessState)
                Catch
                    ' When a handler throws, the state becomes UNKNOWN and the next handler still
                    ' gets its turn.
                    intProcessState = enConnectionProcessState.PROCESSSTATE_UNKNOWN
                End Try

                If intProcessState = enConnectionProcessState.PROCESSSTATE_YES Then
                    Exit Sub
                End If
            Next
        End If
    End Sub

    'to register the dial sub or remove
    Public Shared Sub RegisterDial(ByRef DialAdr As Del_Dial)
        Try
            aryLiDialer.Add(DialAdr)
        Catch
        End Try
    End Sub

    Public Shared Sub UnregisterDial(ByRef DialAdr As Del_Dial)
        Try

            ' Each Remove call drops only one occurrence, so the loop is needed to clear every
            ' duplicate that RegisterDial allowed.
            While aryLiDialer.Contains(DialAdr) = True
                aryLiDialer.Remove(DialAdr)
            End While

        Catch
        End Try
    End Sub
#End Region

#Region "Functions"
    Public Shared Function GetRawDialPhoneNumber(ByVal strPhoneNumber As String) As String
        Dim intCount As Integer = 0
        Dim strPhone As String = ""

        ' A leading '+' is kept, even though the digit filter below would drop it. For example,
        ' "+1 (555) 12-34" becomes "+15551234", and an empty string returns "".
        If strPhoneNumber.Length > 0 AndAlso strPhoneNumber(intCount) = "+"c Then
            strPhone &= strPhoneNumber(intCount)
        End If

        While intCount < strPhoneNumber.Length
            ' Char.IsNumber also accepts Unicode numeric characters outside 0-9, so such
            ' characters are kept too.
            If Char.IsNumber(strPhoneNumber.Chars(intCount)) = True Then
                strPhone &= strPhoneNumber.Chars(intCount)
            End If
            intCount += 1
        End While
        GetRawDialPhoneNumber = strPhone
    End Function
#End Region

#Region "local Functions"

    'Plays the dial tones of the number, e.g. for dialing with a second gsm device
    Private Shared Sub PlayDialTone(ByVal strPhoneNumber As String)
        Dim i As Integer
        Dim strPath As String
        Dim strFile As String

        Try

            'Set the path to the beep-sounds
            strPath = Strings.Pathes.Beep & "\dtmf-"

            ' Each character maps to dtmf-<digit>.wav, dtmf-pound.wav or dtmf-star.wav in the beep
            ' folder. Other characters, such as '+' or spaces, are skipped, and so are missing
            ' files. Any exception ends playback silently.
            For i = 0 To strPhoneNumber.Length - 1
                Select Case strPhoneNumber.Substring(i, 1)
                    Case "0"
                        strFile = strPath & "0.wav"
                    Case "1"
                        strFile = strPath & "1.wav"
                    Case "2"
                        strFile = strPath & "2.wav"
                    Case "3"
                        strFile = strPath & "3.wav"
                    Case "4"
                        strFile = strPath & "4.wav"
                    Case "5"
                        strFile = strPath & "5.wav"
                    Case "6"
                        strFile = strPath & "6.wav"
                    Case "7"
                        strFile = strPath & "7.wav"
                    Case "8"
                        strFile = strPath & "8.wav"
                    Case "9"
                        strFile = strPath & "9.wav"
                    Case "#"
                        strFile = strPath & "pound.wav"
                    Case "*"
                        strFile = strPath & "star.wav"
                    Case Else
                        strFile = ""
                End Select
                If strFile.Length > 0 Then
                    If System.IO.File.Exists(strFile) = True Then
                        Audio.play_wav_or_mp3(strFile, False)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub
#End Region

End Class
End Namespace
