Imports System.IO

Class clsGrade2Translator
    ''' <summary>
    ''' Translator used by every wrapper below; while it is Nothing, the Boolean queries return
    ''' False and the text functions return their input unchanged.
    ''' </summary>
    Friend Shared ActualTranslator As GradeTwo
    Friend Shared AvailableTranslators As List(Of GradeTwo)
    ''' <summary>
    ''' Cache of recent contractions: LastCOrigWords and LastCTranslWords are parallel lists where
    ''' index i of one pairs with index i of the other, and both are valid only for LastCTranslator.
    ''' </summary>
    Private Shared LastCTranslator As GradeTwo = Nothing
    Private Shared LastCOrigWords As New ArrayList()
    Private Shared LastCTranslWords As New ArrayList()

    Friend Shared Function CanContract() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.canContract
    End Function

    Friend Shared Function CanDecontract() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.canDecontract
    End Function

    Friend Shared Function DecontractWholeWordsOnly() As Boolean
        If ActualTranslator Is Nothing Then Return False
        Return ActualTranslator.DecontractWholeWordsOnly
    End Function

    ''' <summary>
    ''' Looks in the cache first and calls DoContract only on a miss; an empty DoContract result is
    ''' replaced by the input. The pair is then cached in either case, so a hit is removed and
    ''' re-appended, which moves it to the newest end.
    ''' </summary>
    Public Shared Function Contract(ByVal UncontractedText As String) As String
        If ActualTranslator Is Nothing Then Return UncontractedText
        Dim ContractedText As String = ""
        If Not CheckLastContractedWords(ActualTranslator, UncontractedText, ContractedText) Then
            ContractedText = ActualTranslator.DoContract(UncontractedText)
            If ContractedText = "" Then
                ContractedText = UncontractedText
            End If
        End If
        RememberContraction(ActualTranslator, UncontractedText, ContractedText)
        Return ContractedText
    End Function

    Public Shared Function Decontract(ByVal ContractedText As String) As String
        If ActualTranslator Is Nothing Then Return ContractedText
        Return ActualTranslator.DoDecontract(ContractedText)
    End Function

    Public Shared Function ParseBeforeContract(ByVal UncontractedText As String) As String
        If ActualTranslator Is Nothing Then Return UncontractedText
        Return ActualTranslator.DoParse(UncontractedText)
    End Function

    ''' <summary>
    ''' Linear search for the first stored input equal to UncontractedText; a different translator
    ''' always misses. On a hit, the pair is taken out of both lists at the same index, and the
    ''' method returns at once so the loop does not continue after the removal.
    ''' </summary>
    Private Shared Function CheckLastContractedWords(ByVal translator As GradeTwo, ByVal UncontractedText As String, ByRef ContractedText As String) As Boolean
        If translator IsNot LastCTranslator Then
            Return False
        End If
        Dim ct As Integer = 0
        For Each t As String In LastCOrigWords
            If t = UncontractedText Then
                ContractedText = CType(LastCTranslWords(ct), String)
                LastCOrigWords.RemoveAt(ct)
                LastCTranslWords.RemoveAt(ct)
                Return True
            End If
            ct += 1
        Next
        Return False
    End Function

    ''' <summary>
    ''' Switching translators empties the cache before adding. The lists are capped at 20 entries,
    ''' so the 21st add drops index 0, the oldest pair.
    ''' </summary>
    Private Shared Sub RememberContraction(ByVal translator As GradeTwo, ByVal UncontractedText As String, ByVal ContractedText As String)
        If translator IsNot LastCTranslator Then
            LastCTranslator = translator
            LastCOrigWords.Clear()
            LastCTranslWords.Clear()
        End If
        LastCOrigWords.Add(UncontractedText)
        LastCTranslWords.Add(ContractedText)
        If LastCOrigWords.Count > 20 Then
            LastCOrigWords.RemoveAt(0)
            LastCTranslWords.RemoveAt(0)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the translator list from the matching DLLs in the local path, then orders it for
    ''' the device language. An ActualTranslator that is already set is kept. Otherwise the one
    ''' whose Name exactly equals EditorSettings.Translator is used, falling back to the first entry
    ''' of the sorted list. It stays Nothing if no translator loaded.
    ''' </summary>
    Friend Shared Sub init()
        AvailableTranslators = New List(Of GradeTwo)
        Dim di As New DirectoryInfo(Strings.Pathes.Local)
        LoadTransInDir(di, "ProntoGrade2*.dll")
        SortTranslators()

        If ActualTranslator Is Nothing Then
            For Each trans As GradeTwo In AvailableTranslators
                If trans.Name = EditorSettings.Translator Then
                    ActualTranslator = trans
                    Exit For
                End If
            Next
        End If
        If ActualTranslator Is Nothing AndAlso AvailableTranslators.Count > 0 Then
            ActualTranslator = CType(AvailableTranslators(0), GradeTwo)
        End If
    End Sub

    ''' <summary>
    ''' Orders translators by a language-specific list of lowercase name fragments, matched as
    ''' substrings. For 1031, a translator whose name contains "kurzschrift" comes first, then the
    ''' English ones. Unmatched translators follow in their load order.
    ''' </summary>
    Private Shared Sub SortTranslators()
        Dim st As String
        Dim tab As String = ""
        Select Case Config.DeviceLanguage
            Case 1030 'LANG_DANISH
                tab = "Grade1 6dots DK,Grade2 6dots DK,Grade1 8dots DK,Grade2 8dots DK,English uncontracted, English contracted"
            Case 1031 'LANG_GERMAN
                tab = "Kurzschrift, English uncontracted, English contracted"
            Case 1033 'LANG_ENGLISH
                tab = "English uncontracted, English contracted"
            Case 1036 'LANG_FRENCH
                tab = "Grade2 French"
        End Select
        Dim newSort As New List(Of GradeTwo)
        ' For a language not listed, tab stays empty and Split yields one empty fragment; IndexOf
        ' of an empty string returns 0, so every translator matches and the load order is kept.
        For Each st In tab.Split(","c)
            st = st.Trim.ToLower
            Dim gt As GradeTwo
            For Each gt In AvailableTranslators
                If gt.Name.ToLower.IndexOf(st) >= 0 Then
                    If Not newSort.Contains(gt) Then
                        newSort.Add(gt)
                    End If
                End If
            Next
        Next
        For Each gt As GradeTwo In AvailableTranslators
            If Not newSort.Contains(gt) Then
                newSort.Add(gt)
            End If
        Next
        AvailableTranslators = newSort
    End Sub

    ''' <summary>
    ''' A missing directory adds nothing, leaving AvailableTranslators empty.
    ''' </summary>
    Private Shared Sub LoadTransInDir(ByVal di As DirectoryInfo, ByVal searchPattern As String)
        Dim fi As FileInfo
        If Not di.Exists Then Return
        Dim fis() As FileInfo = di.GetFiles(searchPattern)
        If fis.GetLength(0) > 0 Then
            For Each fi In fis
                CallLoader(fi.FullName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Expects a type named from the first module's name via remove_ext plus ".Translators", with
    ''' an init method. That method is invoked on a new instance and its result must be an
    ''' ArrayList. Items whose type name is GradeTwo are added. Any exception is caught and ignored,
    ''' so a failing DLL adds nothing.
    ''' </summary>
    Private Shared Sub CallLoader(ByVal fullName As String)
        Try
            Dim asy As Reflection.Assembly
            asy = Reflection.Assembly.LoadFrom(fullName)
            Dim mainMod As Reflection.Module = asy.GetModules()(0)
            Dim [cType] As Type = mainMod.GetType(Strings.Pathes.remove_ext(mainMod.Name) + ".Translators")
            Dim lMethod As Reflection.MethodInfo = [cType].GetMethod("init")
            If lMethod Is Nothing Then Return
            Dim lObj As Object = asy.CreateInstance([cType].ToString())
            Dim traObj As Object = lMethod.Invoke(lObj, Nothing)
            If traObj.GetType().Name = "ArrayList" Then
                Dim trans As ArrayList = CType(traObj, ArrayList)
                For Each traObj In trans
                    If traObj.GetType().Name = "GradeTwo" Then
                        AvailableTranslators.Add(CType(traObj, GradeTwo))
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
