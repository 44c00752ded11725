' Front end to the German contraction and decontraction engine, which works on shared module
' state. Initialize stores the dictionary folder, runs the engine's set-up routines and subscribes
' to file-save events so that edited exception dictionaries are reloaded. ContractText and
' DecontractText each load their input into the engine's state, run it, read the result from a
' StringBuilder and reset the state. Both of them catch every exception, so on failure the caller
' only sees the output variable left as it was.
Imports Pronto

Public Class KurzschriftD
    ''' <summary>
    ''' Guards the event subscription, so repeated calls to Initialize do not add the handler twice.
    ''' </summary>
    Private Shared boInit As Boolean = False
    Public Shared Sub Initialize(ByVal strExceptionDictionariesFilePathPara As String)
        Try
            If Not boInit Then
                AddHandler AppManager.On_FileSaved, AddressOf APPManager_On_FileSaved
            End If
            boInit = True
            strFilePath = strExceptionDictionariesFilePathPara
            ' A trailing backslash is added because file names are joined directly onto this path
            ' later.
            If Not strFilePath.EndsWith("\") Then strFilePath = strFilePath & "\"
            OnInit()
            Pre_Init_Contract()
            Pre_Init_Decontract()

        Catch ex As Exception
            boInit = False
            RemoveHandler AppManager.On_FileSaved, AddressOf APPManager_On_FileSaved
            Throw
        End Try
    End Sub

    Public Shared Sub Terminate()
        Try
            boInit = False
            OnTerminate()
        Catch ex As Exception

        End Try
    End Sub


    Public Shared Sub ContractText(ByVal strText As String, ByRef strContractText As String)
        Try
            ' For empty input, strContractText keeps whatever value the caller passed in.
            If strText.Length = 0 Then Exit Sub
            ' Padding with spaces gives the first and last words a boundary; the two added
            ' characters are cut off again after translation.
            strNonShorthandSource = " " & strText & " "
            StringVersion_Init_Contract()
            ' Code original de Pronto Translator modifié
            '-------------------------------------------
            inpfile = strFilePath & "shorthand.txt"
            tmpfehlt = 0
            translate()
            ' Code original de Pronto Translator
            '-----------------------------------
            strContractText = strbdNonShorthandOut.ToString
            ' If the result is shorter than two characters, Substring throws and the untrimmed
            ' result is kept.
            Try
                strContractText = strContractText.Substring(1, strContractText.Length - 2)
            Catch ex As Exception

            End Try
            StringVersion_Reset_Contract()
        Catch ex As Exception
            StringVersion_Reset_Contract()
        End Try
    End Sub


    Public Shared Sub DecontractText(ByVal strText As String, ByRef strDecontractText As String)
        Try
            ' Unlike ContractText, empty input explicitly yields an empty result.
            If strText.Length = 0 Then
                strDecontractText = ""
                Exit Sub
            End If
            StringVersion_Init_Decontract(strFilePath)
            strShorthandSource = strText
            Start_Decontract()
            strDecontractText = strbdShorthandDestination.ToString
            StringVersion_Reset_Decontract()

        Catch ex As Exception
            StringVersion_Reset_Decontract()
        End Try
    End Sub

    Private Shared Sub APPManager_On_FileSaved(ByVal strFilename As String)
        Try
            ' Only the three user exception dictionaries trigger a reload, and file names are
            ' compared without regard to case.
            If strFilename.ToLower.EndsWith("dic") Then
                Dim strExceptionFullPathFilename As String = Pronto.Strings.Pathes.User & "\bks2txt.dic"
                If strFilename.ToLower = strExceptionFullPathFilename.ToLower Then
                    OnReloadExceptionalFile()
                    Exit Sub
                End If
                strExceptionFullPathFilename = Pronto.Strings.Pathes.User & "\bks2txt_Wortteile.dic"
                If strFilename.ToLower = strExceptionFullPathFilename.ToLower Then
                    OnReloadExceptionalFile()
                    Exit Sub
                End If
                strExceptionFullPathFilename = Pronto.Strings.Pathes.User & "\txt2bks.dic"
                If strFilename.ToLower = strExceptionFullPathFilename.ToLower Then
                    OnReloadExceptionalFile()
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
