' Lets contraction and decontraction routines elsewhere, which call VB-style file functions, work
' on in-memory strings, StringBuilders and ArrayLists instead of files. The public wrappers Dir,
' FreeFile, FileOpen, PrintLine, Print, LineInput, InputString, Input, Seek, EOF, LOF and Rename
' forward to StringVersion_ counterparts. FileOpen records which file number belongs to which
' known file name, and later calls dispatch on that number. boIsContracting, set by
' StringVersion_Init_Contract or StringVersion_Init_Decontract, chooses which name table and which
' number fields apply, so the matching Init must run before any file call. Only the dictionary
' files under strFilePath are actually read from disk; every other name is backed by module state
' that the calling routine fills beforehand or reads afterwards.
Imports System
Imports System.IO 'StreamReader & StreamWriter
Imports System.Text 'StringBuilder
Imports System.Collections
Imports System.Reflection
'Ensure that the ComponentModel reference is added for the component
Imports System.ComponentModel
'Ensure that the Design reference is added for the designer
Imports System.ComponentModel.Design
'Ensure that Serialization names are available
'Ensure that Type Converters
Imports System.ComponentModel.TypeConverter

''' <summary>
''' Because every member is shared module state, only one contraction or decontraction can run at a
''' time.
''' </summary>
Module KurzschriftDHelper

    ''' <summary>
    ''' Holds a string of any length but never returns more than the fixed length, e.g. with length
    ''' 5 and value "Kurzschrift" the getter returns "Kurzs".
    ''' </summary>
    Public Class clsMyFixedString
        'Hintergrund dieser Klasse ist, daß man diese Klasse über Funktionen an andere Module übergeben kann.
        'Wenn ein -als Variable oder als MyFixedString Class Member- Fixstring in einem anderen Modul an eine Funktion 
        'übergeben wird, so muß diese Funktion entweder in einer weiteren Klasse publiziert werden oder als Pointer (Byref) und ReDi zurückgegeben werden.

        Private m_strText As String
        ''' <summary>
        ''' Upper limit applied only when reading; the stored text itself is never cut.
        ''' </summary>
        Private m_intFixedLength As Integer

        Public Sub New(ByVal intFixedLengthPara As Integer)
            m_intFixedLength = intFixedLengthPara
            m_strText = ""
        End Sub

        Public Property value() As String
            Get
                ' Shorter or equal text is returned unchanged, with no padding up to the fixed
                ' length.
                If m_strText.Length <= m_intFixedLength Then
                    Return m_strText
                Else
                    'Read-Modi (eventuell auch in Dir, LineInput) sollen bitte die Länge nicht ändern
                    Return m_strText.Substring(0, m_intFixedLength)
                End If
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as an empty string, so the getter's Length call can't fail.
                If Value Is Nothing Then
                    m_strText = ""
                Else
                    'Write-Modi (auch Open) sollen die Länge vorgeben
                    m_strText = Value
                End If
            End Set
        End Property

    End Class


    '  ab hier kopiert: 
    Const C_FILE_EXEPTIONALS As String = "dwbks.lst"
    ''' <summary>
    ''' Real dictionary file under strFilePath that stands behind the name dwbks.lst during
    ''' contraction.
    ''' </summary>
    Public Const C_FILE_EXEPTIONALS_PRONTOFILENAME As String = "txt2bks.dic"
    Const C_FILE_EXEPTIONALS_TMP As String = "dwbks.tmp"
    Const C_FILE_TMP As String = "shorthand.txt.tmp"
    ''' <summary>
    ''' Name under which strNonShorthandSource is read, in both Binary and Input mode.
    ''' </summary>
    Public Const C_FILE_SOURCE As String = "shorthand.txt"
    Const C_FILE_IN As String = "shorthand.ein"
    Const C_FILE_OUT As String = "shorthand.bks"

    'Decontraction  ********************************************* decontraction ************************************
    Public Const C_FILE_DECONTRACT_SOURCE_SHORTHAND As String = "Decontract.bks"
    ''' <summary>
    ''' Output name whose PrintLine calls collect into strbdShorthandDestination.
    ''' </summary>
    Public Const C_FILE_DECONTRACT_DESTINATION As String = "Decontract.bks.txt"
    Const C_FILE_DECONTRACT_EXCEPTIONALS As String = "bks2txt.lst"
    ''' <summary>
    ''' Real file loaded into arliShorthandExceptionals by Pre_Init_Contract and served as
    ''' bks2txt.lst.
    ''' </summary>
    Public Const C_FILE_DECONTRACT_EXCEPTIONALS_PRONTOFILENAME As String = "bks2txt.dic"
    Const C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS As String = "bks2txt.lsw"
    ''' <summary>
    ''' Real file under strFilePath that is read line by line when bks2txt.lsw is opened.
    ''' </summary>
    Public Const C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS_PRONTOFILENAME As String = "bks2txt_Wortteile.dic"

    Public Const C_EXCEPTIONAL_FILEEXT As String = "dic"

    ''' <summary>
    ''' Field separator used by StringVersion_Input when splitting strNonShorthandIn.
    ''' </summary>
    Const C_SEPERATOR As Char = ","c

    '  until here

#Region "Variables and types related to string version"

    ''' <summary>
    ''' Selects the contract or decontract branch in Dir, FreeFile, FileOpen, FileClose, PrintLine,
    ''' LineInput and EOF; Print, Input, InputString, Seek, LOF and Rename do not look at it.
    ''' </summary>
    Dim boIsContracting As Boolean = False

    ''' <summary>
    ''' Joined directly in front of file names, so it has to end with a path separator, or be empty
    ''' to mean the current directory.
    ''' </summary>
    Public strFilePath As String = ""

    ''' <summary>
    ''' Read by InputString and measured by LOF; Rename replaces it with the text gathered in
    ''' strbdNonShorthandTMP.
    ''' </summary>
    Public strNonShorthandSource As String 'Non shorthand text in DelBy0Done (upper routine calling contraction)
    Public strbdNonShorthandOut As System.Text.StringBuilder ' line by line written shorthand text
    ''' <summary>
    ''' Snapshot of strbdNonShorthandIn, taken when shorthand.ein is opened for Input, that
    ''' StringVersion_Input splits at commas.
    ''' </summary>
    Private strNonShorthandIn As String 'Stores the txt coming from the upper routine, required for contraction, transformation to TXT2BKS.x and JOINT contraction routine
    Private strbdNonShorthandTMP As System.Text.StringBuilder 'cleaned up text to be contracted
    Private strbdNonShorthandIn As System.Text.StringBuilder 'Holds Strings required for contraction
    ''' <summary>
    ''' Each PrintLine to dwbks.tmp adds one entry, and LineInput on dwbks.tmp hands them back in
    ''' order.
    ''' </summary>
    Public arliNonShorthandExceptionalsTMP As ArrayList 'the exceptional entries stored by the 2 string plugin code

    ''' <summary>
    ''' Zero-based character index into strNonShorthandSource, shared by the Binary and Input
    ''' numbers of shorthand.txt.
    ''' </summary>
    Private intNonShorthandSourcePositionPointer As Integer = 0 'x Zeiger auf: strNonShorthandSource
    ''' <summary>
    ''' Zero-based index into strNonShorthandIn; -1 marks that the final field has been read.
    ''' </summary>
    Private intNonShorthandInPositionPointer As Integer = 0 'x Zeiger auf: strNonShorthandIn
    Private intNonShorthandExceptionalsTMPCollectionPointer As Integer = 0 'x

    ''' <summary>
    ''' Left at -1 until StringVersion_Init_Contract sets it to 0, so the first FreeFile of a run
    ''' returns 1.
    ''' </summary>
    Private intFileIDStringCounter_Contract As Integer = -1 'x gives the freefile function of filemanaging
    ''' <summary>
    ''' Each ID field stays -1 until FileOpen maps a name to it, and numbers from FreeFile are at
    ''' least 1, so an unopened ID never matches a Select Case.
    ''' </summary>
    Private intFileID_StringSource_Input As Integer = -1 'x account ID
    Private intFileID_StringSource_BinaryInput As Integer = -1 'x account ID
    Private intFileID_StringTMP_Output As Integer = -1 'x account ID
    Private intFileID_StringIn_Input As Integer = -1 'x account ID
    Private intFileID_StringIn_Output As Integer = -1 'x account ID
    Private intFileID_StringOut_Output As Integer = -1 'x account ID
    Private intFileID_StringExeptionals_Input As Integer = -1 'x account ID enthält die zu beachtenden Ausnahmewörter
    Private intFileID_StringExeptionals_TMP_Output As Integer = -1 'x account ID
    Private intFileID_StringExeptionals_TMP_Input As Integer = -1 'x account ID

    ''' <summary>
    ''' Text split at CR LF by LineInput on Decontract.bks.
    ''' </summary>
    Public strShorthandSource As String 'Shorthand text in DelBy0Done (upper routine calling de-contraction)
    Public strbdShorthandDestination As System.Text.StringBuilder 'Holds the decontracted Destination Text which will be forwarded to DelBy0Done
    Public arliShorthandExceptionals As ArrayList

    ''' <summary>
    ''' Index into strShorthandSource of the next line start; -1 once the last line has been
    ''' returned.
    ''' </summary>
    Private intShorthandSourcePositionPointer As Integer = 0 'x Zeiger auf: strNonShorthandSource
    Private intShorthandExceptionalsCollectionPointer As Integer = 0 'x

    Private intFileIDStringCounter_Decontract As Integer = -1 'x gives the freefile function of filemanaging
    Private intFileID_StringSource_DecontractInput As Integer = -1 'x account ID
    Private intFileID_StringExeptionals_DecontractInput As Integer = -1 'x account ID enthält die zu beachtenden Ausnahmewörter
    Private intFileID_StringExeptionalsWordparts_DecontractInput As Integer = -1 'x account ID enthält die zu beachtenden Ausnahmewörter
    Private intFileID_StringDestination_DecontractOutput As Integer = -1 'x account ID

    ''' <summary>
    ''' The only real file handles here, opened on dictionary files by FileOpen and closed by
    ''' FileClose.
    ''' </summary>
    Private ReaderExeptionals As StreamReader
    Private ReaderDecontractExeptionalsWordparts As StreamReader 'x

#End Region

    Public Function Dir(ByVal PathName As String) As String
        Return StringVersion_Dir(PathName)
    End Function

    Public Function FreeFile() As Integer
        Return StringVersion_FreeFile()
    End Function

    ''' <summary>
    ''' Any exception from StringVersion_Kill is swallowed so the calling routine goes on.
    ''' </summary>
    Public Sub Kill(ByVal PathName As String)
        Try
            StringVersion_Kill(PathName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the three modes this module maps; any other mode leaves FileOpen without effect.
    ''' </summary>
    Public Enum OpenMode
        Input = 0
        Output = 1
        Binary = 2
    End Enum

    ''' <summary>
    ''' Exceptions for unknown names are swallowed here, so such a number stays unmapped and the
    ''' first Print, LineInput or EOF on it throws instead.
    ''' </summary>
    Public Sub FileOpen(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        Try
            StringVersion_FileOpen(FileNumber, FileName, Mode)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub FileClose(ByVal ParamArray FileNumbers As Integer())
        StringVersion_FileClose(FileNumbers)
    End Sub

    Public Sub PrintLine(ByVal FileNumber As Integer, ByVal Output As String)
        StringVersion_PrintLine(FileNumber, Output)
    End Sub


    Public Sub Print(ByVal FileNumber As Integer, ByVal Output As String)
        StringVersion_Print(FileNumber, Output)
    End Sub

    Public Function LineInput(ByVal FileNumber As Integer) As String
        Return StringVersion_LineInput(FileNumber)
    End Function

    Public Function InputString(ByVal FileNumber As Integer, ByVal CharCount As Integer) As String
        Return StringVersion_InputString(FileNumber, CharCount)
    End Function

    Public Sub Input(ByVal FileNumber As Integer, ByRef Value As String)
        StringVersion_Input(FileNumber, Value)
    End Sub

    Public Sub Seek(ByVal FileNumber As Integer, ByVal Position As Long)
        StringVersion_Seek(FileNumber, Position)
    End Sub

    Public Function Seek(ByVal FileNumber As Integer) As Long
        Return StringVersion_Seek(FileNumber)
    End Function

    Public Function EOF(ByVal FileNumber As Integer) As Boolean
        Return StringVersion_EOF(FileNumber)
    End Function

    Public Function LOF(ByVal FileNumber As Integer) As Long
        Return StringVersion_LOF(FileNumber)
    End Function

    Public Sub Rename(ByVal OldPath As String, ByVal NewPath As String)
        StringVersion_Rename(OldPath, NewPath)
    End Sub

    ''' <summary>
    ''' Returns "" for Nothing or empty input before calling Strings.Replace.
    ''' </summary>
    Public Function ProntoRe_place(ByRef str As String, ByRef strPara1 As String, ByRef strPara2 As String) As String

        If str Is Nothing Then
            Return ""
        End If
        If str.Length = 0 Then
            Return ""
        End If

        Return Strings.Replace(str, strPara1, strPara2)

    End Function

    ''' <summary>
    ''' Must run before Pre_Init_Contract, which calls Clear on arliShorthandExceptionals and would
    ''' otherwise fail silently and leave the list unloaded.
    ''' </summary>
    Public Sub OnInit()
        Try

            arliNonShorthandExceptionalsTMP = New ArrayList()
            arliShorthandExceptionals = New ArrayList()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds arliShorthandExceptionals from bks2txt.dic; if the file is missing the list stays
    ''' empty, so Dir reports bks2txt.lst as absent.
    ''' </summary>
    Public Sub Pre_Init_Contract()
        Try
            arliShorthandExceptionals.Clear()
            If Not IO.File.Exists(strFilePath & C_FILE_DECONTRACT_EXCEPTIONALS_PRONTOFILENAME) Then
                Return
            End If

            Using srExceptionals As New IO.StreamReader(strFilePath & C_FILE_DECONTRACT_EXCEPTIONALS_PRONTOFILENAME)
                Dim strLine As String
                ' ReadLine returns Nothing at end of file, which both stops the loop and keeps
                ' Nothing out of the list.
                Do
                    strLine = srExceptionals.ReadLine()
                    If Not strLine Is Nothing Then
                        arliShorthandExceptionals.Add(strLine)
                    End If
                Loop While Not strLine Is Nothing
                srExceptionals.Close()
            End Using

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fresh lists are created before BKS2Txt_Init_Decontract runs; Terminate_DeContract later
    ''' calls Clear on each of them.
    ''' </summary>
    Public Sub Pre_Init_Decontract()
        Try

            bks2txt_bas.l2 = New ArrayList()
            bks2txt_bas.l3 = New ArrayList()
            bks2txt_bas.l4 = New ArrayList()
            bks2txt_bas.l5 = New ArrayList()
            bks2txt_bas.l6 = New ArrayList()
            bks2txt_bas.l7 = New ArrayList()
            bks2txt_bas.l8 = New ArrayList()

            bks2txt_bas.e2 = New ArrayList()
            bks2txt_bas.e3 = New ArrayList()
            bks2txt_bas.e4 = New ArrayList()
            bks2txt_bas.e5 = New ArrayList()
            bks2txt_bas.e6 = New ArrayList()
            bks2txt_bas.e7 = New ArrayList()
            bks2txt_bas.e8 = New ArrayList()

            bks2txt_frm.BKS2Txt_Init_Decontract()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Call before a contraction: resets the number counter and all IDs, so numbers from an earlier
    ''' run can't match a newly opened name.
    ''' </summary>
    Public Sub StringVersion_Init_Contract()

        boIsContracting = True

        intFileIDStringCounter_Contract = 0
        intFileID_StringSource_Input = -1
        intFileID_StringSource_BinaryInput = -1
        intFileID_StringTMP_Output = -1
        intFileID_StringIn_Input = -1
        intFileID_StringIn_Output = -1
        intFileID_StringOut_Output = -1
        intFileID_StringExeptionals_Input = -1 'enthält die zu beachtenden Ausnahmewörter
        intFileID_StringExeptionals_TMP_Output = -1
        intFileID_StringExeptionals_TMP_Input = -1

        Module1.dg = 0 'x
        Module1.fertig = 0 'x

    End Sub

    ''' <summary>
    ''' Empties the contraction text buffers but keeps the builder objects, the file IDs and the
    ''' pointers.
    ''' </summary>
    Public Sub StringVersion_Reset_Contract()

        Try

            strNonShorthandSource = "" 'x
            If Not strbdNonShorthandOut Is Nothing Then strbdNonShorthandOut.Length = 0 'x
            strNonShorthandIn = "" 'x
            If Not strbdNonShorthandTMP Is Nothing Then strbdNonShorthandTMP.Length = 0 'x
            If Not strbdNonShorthandIn Is Nothing Then strbdNonShorthandIn.Length = 0 'x
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Sets bks2txt_frm.Cmmd to strFilePathPara followed by Decontract.bks; that name is accepted
    ''' by Dir and mapped to strShorthandSource when opened for Input.
    ''' </summary>
    Public Sub StringVersion_Init_Decontract(ByVal strFilePathPara As String)

        boIsContracting = False

        intFileIDStringCounter_Decontract = 0
        bks2txt_frm.Cmmd = strFilePathPara & C_FILE_DECONTRACT_SOURCE_SHORTHAND
        intFileID_StringSource_DecontractInput = -1
        intFileID_StringExeptionals_DecontractInput = -1 'enthält die zu beachtenden Ausnahmewörter
        intFileID_StringExeptionalsWordparts_DecontractInput = -1 'enthält die zu beachtenden Ausnahmewörter
        intFileID_StringDestination_DecontractOutput = -1


        bks2txt_bas.AnfangGroß = 0
        bks2txt_bas.Dauergroß = 0
        bks2txt_bas.Euroaktiv = 0

    End Sub

    ''' <summary>
    ''' Empties the decontraction input string and output builder without dropping the builder
    ''' object.
    ''' </summary>
    Public Sub StringVersion_Reset_Decontract()

        Try
            strShorthandSource = "" 'x
            If Not strbdShorthandDestination Is Nothing Then strbdShorthandDestination.Length = 0 'x

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Each release sits in its own Try, so a failure in one still lets the rest and the two
    ''' Terminate calls run.
    ''' </summary>
    Public Sub OnTerminate()
        Try
            Try
                If Not arliNonShorthandExceptionalsTMP Is Nothing Then
                    arliNonShorthandExceptionalsTMP.Clear()
                    arliNonShorthandExceptionalsTMP = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not arliShorthandExceptionals Is Nothing Then
                    arliShorthandExceptionals.Clear()
                    arliShorthandExceptionals = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not strbdNonShorthandOut Is Nothing Then
                    strbdNonShorthandOut.Length = 0
                    strbdNonShorthandOut = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not strbdNonShorthandTMP Is Nothing Then
                    strbdNonShorthandTMP.Length = 0
                    strbdNonShorthandTMP = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not strbdNonShorthandIn Is Nothing Then
                    strbdNonShorthandIn.Length = 0
                    strbdNonShorthandIn = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not strbdShorthandDestination Is Nothing Then
                    strbdShorthandDestination.Length = 0
                    strbdShorthandDestination = Nothing
                End If
            Catch ex As Exception
            End Try

            'for decontract:
            Try
                ' The reader references are dropped here without a Close call.
                If Not ReaderExeptionals Is Nothing Then
                    ReaderExeptionals = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not ReaderDecontractExeptionalsWordparts Is Nothing Then
                    ReaderDecontractExeptionalsWordparts = Nothing
                End If
            Catch ex As Exception
            End Try


            ' Set to empty rather than Nothing, so later Length and Substring calls on them still
            ' work.
            strNonShorthandSource = "" 'finally make it free text free for garbage collection
            strNonShorthandIn = "" 'finally make it free text free for garbage collection
            strShorthandSource = "" 'finally make it free text free for garbage collection

            Terminate_Contract()
            Terminate_DeContract()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Throws at the first list that is Nothing; the Catch then skips the remaining Clear calls.
    ''' </summary>
    Private Sub Terminate_DeContract()
        Try

            bks2txt_bas.l2.Clear()
            bks2txt_bas.l3.Clear()
            bks2txt_bas.l4.Clear()
            bks2txt_bas.l5.Clear()
            bks2txt_bas.l6.Clear()
            bks2txt_bas.l7.Clear()
            bks2txt_bas.l8.Clear()

            bks2txt_bas.e2.Clear()
            bks2txt_bas.e3.Clear()
            bks2txt_bas.e4.Clear()
            bks2txt_bas.e5.Clear()
            bks2txt_bas.e6.Clear()
            bks2txt_bas.e7.Clear()
            bks2txt_bas.e8.Clear()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Terminate_Contract()
        Try
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The order matters: OnTerminate drops the lists, OnInit recreates them, and only then can the
    ''' two Pre_Init calls fill them from disk again.
    ''' </summary>
    Public Sub OnReloadExceptionalFile()

        Try
            Call OnTerminate()
            Call OnInit()

            Call Pre_Init_Contract()
            Call Pre_Init_Decontract()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Answers as if the file existed by returning just its file name, or "" when it is absent;
    ''' only the file name part of PathName is compared, and unknown names throw.
    ''' </summary>
    Private Function StringVersion_Dir(ByVal PathName As String) As String

        Dim strFileNameOnly As String

        If boIsContracting = True Then

            strFileNameOnly = System.IO.Path.GetFileName(PathName)
            ' dwbks.lst exists only if the real txt2bks.dic is present under strFilePath.
            If strFileNameOnly = C_FILE_EXEPTIONALS Then
                If IO.File.Exists(strFilePath & C_FILE_EXEPTIONALS_PRONTOFILENAME) Then
                    Return Path.GetFileName(PathName)
                Else
                    Return ""
                End If

            ElseIf strFileNameOnly = C_FILE_EXEPTIONALS_TMP Then
                ' dwbks.tmp counts as present only after PrintLine has added at least one entry.
                If arliNonShorthandExceptionalsTMP Is Nothing Then
                    Return ""
                ElseIf arliNonShorthandExceptionalsTMP.Count = 0 Then
                    Return ""
                Else
                    Return Path.GetFileName(PathName)
                End If

            ElseIf strFileNameOnly = C_FILE_SOURCE Then
                ' The in-memory working files always report as present.
                Return Path.GetFileName(PathName)
            ElseIf strFileNameOnly = C_FILE_TMP Then
                Return Path.GetFileName(PathName)
            ElseIf strFileNameOnly = C_FILE_IN Then
                Return Path.GetFileName(PathName)
            ElseIf strFileNameOnly = C_FILE_OUT Then
                Return Path.GetFileName(PathName)
            Else
                Throw New Exception("An exception has occurred. StringVersion_Dir " & PathName)
            End If

        Else

            strFileNameOnly = System.IO.Path.GetFileName(PathName)
            ' bks2txt.lst exists only if Pre_Init_Contract loaded at least one line.
            If strFileNameOnly = C_FILE_DECONTRACT_EXCEPTIONALS Then
                If arliShorthandExceptionals Is Nothing Then
                    Return ""
                ElseIf arliShorthandExceptionals.Count = 0 Then
                    Return ""
                Else
                    Return Path.GetFileName(PathName)
                End If
            ElseIf strFileNameOnly = C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS Then
                If IO.File.Exists(strFilePath & C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS_PRONTOFILENAME) Then
                    Return Path.GetFileName(PathName)
                Else
                    Return ""
                End If
            ElseIf strFileNameOnly = C_FILE_DECONTRACT_SOURCE_SHORTHAND Then
                Return Path.GetFileName(PathName)
            Else
                Throw New Exception("An exception has occurred. StringVersion_Dir " & PathName)
            End If

        End If

    End Function

    ''' <summary>
    ''' Each mode keeps its own counter; after 10000 it wraps to 1, so in a run needing 10001
    ''' numbers the last reuses 1.
    ''' </summary>
    Private Function StringVersion_FreeFile() As Integer

        If boIsContracting Then
            intFileIDStringCounter_Contract += 1
            If intFileIDStringCounter_Contract > 10000 Then intFileIDStringCounter_Contract = 1
            Return intFileIDStringCounter_Contract
        Else
            intFileIDStringCounter_Decontract += 1
            If intFileIDStringCounter_Decontract > 10000 Then intFileIDStringCounter_Decontract = 1
            Return intFileIDStringCounter_Decontract
        End If

    End Function

    Private Sub StringVersion_Kill(ByVal PathName As String)
        Try
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StringVersion_FileOpen(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        Try
            If boIsContracting Then
                Call StringVersionContract_SetFileNumberWithFileName(FileNumber, FileName, Mode)
            Else
                Call StringVersionDecontract_SetFileNumberWithFileName(FileNumber, FileName, Mode)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binary mode is not handled during decontraction, so such a call changes nothing.
    ''' </summary>
    Private Sub StringVersionDecontract_SetFileNumberWithFileName(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)

        Dim strFileNameOnly As String

        If Mode = OpenMode.Input Then
            strFileNameOnly = System.IO.Path.GetFileName(FileName)
            ' Resets the read index so LineInput starts again at the first loaded exceptional
            ' entry.
            If strFileNameOnly = C_FILE_DECONTRACT_EXCEPTIONALS Then
                intFileID_StringExeptionals_DecontractInput = FileNumber
                intShorthandExceptionalsCollectionPointer = 0
            ElseIf strFileNameOnly = C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS Then
                intFileID_StringExeptionalsWordparts_DecontractInput = FileNumber
                ' A reader left open from an earlier open is closed before the real wordparts file
                ' is opened again.
                If Not ReaderDecontractExeptionalsWordparts Is Nothing Then ReaderDecontractExeptionalsWordparts.Close()
                ReaderDecontractExeptionalsWordparts = File.OpenText(strFilePath & C_FILE_DECONTRACT_EXCEPTIONALS_WORDPARTS_PRONTOFILENAME)
            ElseIf strFileNameOnly = C_FILE_DECONTRACT_SOURCE_SHORTHAND Then
                intFileID_StringSource_DecontractInput = FileNumber
                ' Every open restarts reading at the first line of strShorthandSource.
                intShorthandSourcePositionPointer = 0
            Else
                Throw New Exception("An exception has occurred. StringVersionDecontract_SetFileNumberWithFileName " & FileName & " Input")
            End If
        End If

        If Mode = OpenMode.Output Then
            strFileNameOnly = System.IO.Path.GetFileName(FileName)
            If strFileNameOnly = C_FILE_DECONTRACT_DESTINATION Then
                intFileID_StringDestination_DecontractOutput = FileNumber
                ' A new builder replaces any earlier output, so the caller has to take
                ' strbdShorthandDestination after writing and before the next open.
                strbdShorthandDestination = New System.Text.StringBuilder
            Else
                Throw New Exception("An exception has occurred. StringVersionDecontract_SetFileNumberWithFileName " & FileName & " Output")
            End If
        End If
    End Sub

    Private Sub StringVersionContract_SetFileNumberWithFileName(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        Dim strFileNameOnly As String

        If Mode = OpenMode.Binary Then
            strFileNameOnly = System.IO.Path.GetFileName(FileName)
            If strFileNameOnly = C_FILE_SOURCE Then
                intFileID_StringSource_BinaryInput = FileNumber
                ' Binary and Input opens of shorthand.txt both reset the same shared pointer.
                intNonShorthandSourcePositionPointer = 0
            Else
                Throw New Exception("An exception has occurred. StringVersion_SetFileNumberWithFileName " & FileName & " Binary")
            End If
        End If

        If Mode = OpenMode.Input Then
            strFileNameOnly = System.IO.Path.GetFileName(FileName)
            If strFileNameOnly = C_FILE_EXEPTIONALS Then
                intFileID_StringExeptionals_Input = FileNumber
                If Not ReaderExeptionals Is Nothing Then ReaderExeptionals.Close()
                ' Opens the real txt2bks.dic; failure to open propagates to FileOpen, which
                ' swallows it and leaves the reader as it was.
                ReaderExeptionals = File.OpenText(strFilePath & C_FILE_EXEPTIONALS_PRONTOFILENAME)
            ElseIf strFileNameOnly = C_FILE_EXEPTIONALS_TMP Then
                intFileID_StringExeptionals_TMP_Input = FileNumber
                intNonShorthandExceptionalsTMPCollectionPointer = 0
            ElseIf strFileNameOnly = C_FILE_SOURCE Then
                intFileID_StringSource_Input = FileNumber
                intNonShorthandSourcePositionPointer = 0
            ElseIf strFileNameOnly = C_FILE_IN Then
                intFileID_StringIn_Input = FileNumber
                intNonShorthandInPositionPointer = 0
                ' Needs the earlier Output open of shorthand.ein to have created
                ' strbdNonShorthandIn; text printed after this snapshot is not seen by Input.
                strNonShorthandIn = strbdNonShorthandIn.ToString 'x
            Else
                Throw New Exception("An exception has occurred. StringVersion_SetFileNumberWithFileName " & FileName & " Input")
            End If
        End If

        If Mode = OpenMode.Output Then
            strFileNameOnly = System.IO.Path.GetFileName(FileName)
            If strFileNameOnly = C_FILE_EXEPTIONALS_TMP Then
                ' The list is not cleared here, so entries are appended to whatever it already
                ' holds.
                intFileID_StringExeptionals_TMP_Output = FileNumber
            ElseIf strFileNameOnly = C_FILE_TMP Then
                intFileID_StringTMP_Output = FileNumber
                ' Each Output open starts a new empty builder, discarding text from an earlier
                ' open of the same name.
                strbdNonShorthandTMP = New System.Text.StringBuilder
            ElseIf strFileNameOnly = C_FILE_IN Then
                intFileID_StringIn_Output = FileNumber
                strbdNonShorthandIn = New System.Text.StringBuilder
            ElseIf strFileNameOnly = C_FILE_OUT Then
                intFileID_StringOut_Output = FileNumber
                strbdNonShorthandOut = New System.Text.StringBuilder
            Else
                Throw New Exception("An exception has occurred. StringVersion_SetFileNumberWithFileName " & FileName & " Output")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the two real readers need closing; in-memory buffers keep their contents for the
    ''' caller, so other numbers are ignored.
    ''' </summary>
    Private Sub StringVersion_FileClose(ByVal ParamArray FileNumbers() As Integer)

        If FileNumbers.Length = 0 Then 'x

        ElseIf boIsContracting Then

            'x : die 7 Dateien ins txt... 
            For Each intFileNumberTMP As Integer In FileNumbers
                Select Case intFileNumberTMP
                    Case intFileID_StringExeptionals_Input
                        ' The reader is closed but kept as a reference, which EOF and LineInput
                        ' still check against Nothing.
                        If ReaderExeptionals Is Nothing = False Then ReaderExeptionals.Close()
                    Case Else
                        'Schweiger
                End Select
            Next

        Else

            'x : die 2 Dateien ins txt... 
            For Each intFileNumberTMP As Integer In FileNumbers

                Select Case intFileNumberTMP
                    Case intFileID_StringExeptionalsWordparts_DecontractInput
                        If Not ReaderDecontractExeptionalsWordparts Is Nothing Then ReaderDecontractExeptionalsWordparts.Close()
                    Case Else
                        'Schweiger
                End Select

            Next

        End If


    End Sub

    ''' <summary>
    ''' Contraction lines become list entries with no line ending; decontraction lines are appended
    ''' with CR LF.
    ''' </summary>
    Private Sub StringVersion_PrintLine(ByVal FileNumber As Integer, ByVal Output As String)

        If boIsContracting Then

            Select Case FileNumber
                Case intFileID_StringExeptionals_TMP_Output
                    arliNonShorthandExceptionalsTMP.Add(Output)

                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_PrintLine  Contract FileNumber: " & FileNumber.ToString)
            End Select

        Else

            Select Case FileNumber

                Case intFileID_StringDestination_DecontractOutput
                    strbdShorthandDestination.Append(Output)
                    strbdShorthandDestination.Append(ChrW(&HD) & ChrW(&HA))
                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_PrintLine Decontract FileNumber: " & FileNumber.ToString)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Dispatches on contraction IDs only and appends without a line break, matching the behaviour
    ''' of Print rather than PrintLine.
    ''' </summary>
    Private Sub StringVersion_Print(ByVal FileNumber As Integer, ByVal Output As String)

        Select Case FileNumber

            Case intFileID_StringOut_Output
                strbdNonShorthandOut.Append(Output)
            Case intFileID_StringTMP_Output
                strbdNonShorthandTMP.Append(Output)
            Case intFileID_StringIn_Output
                strbdNonShorthandIn.Append(Output)
            Case Else
                Throw New Exception("An exception has occurred. StringVersion_Print FileNumber: " & FileNumber.ToString)

        End Select

    End Sub

    ''' <summary>
    ''' Advances the pointer by CharCount before taking the substring; if the range runs past the
    ''' end, "" is returned but the pointer still moves, e.g. length 10, pointer 8, CharCount 5
    ''' gives pointer 13 and "".
    ''' </summary>
    Private Function StringVersion_InputString(ByVal FileNumber As Integer, ByVal CharCount As Integer) As String

        Dim intTMP As Integer
        Dim strTMP As String

        Select Case FileNumber

            Case intFileID_StringSource_BinaryInput
                Try
                    intTMP = intNonShorthandSourcePositionPointer
                    intNonShorthandSourcePositionPointer = intNonShorthandSourcePositionPointer + CharCount
                    strTMP = strNonShorthandSource.Substring(intTMP, CharCount)
                Catch ex As Exception
                    strTMP = ""
                End Try

            Case intFileID_StringSource_Input
                Try
                    intTMP = intNonShorthandSourcePositionPointer
                    intNonShorthandSourcePositionPointer = intNonShorthandSourcePositionPointer + CharCount
                    strTMP = strNonShorthandSource.Substring(intTMP, CharCount)
                Catch ex As Exception
                    strTMP = ""
                End Try

            Case Else
                Throw New Exception("An exception has occurred. StringVersion_InputString FileNumber: " & FileNumber.ToString)

        End Select

        Return strTMP

    End Function

    ''' <summary>
    ''' Length is counted in characters of the source string, not in bytes.
    ''' </summary>
    Private Function StringVersion_LOF(ByVal FileNumber As Integer) As Long

        If FileNumber = intFileID_StringSource_BinaryInput Then

            Return strNonShorthandSource.Length

        Else
            Throw New Exception("An exception has occurred. StringVersion_LOF FileNumber: " & FileNumber.ToString)
        End If

    End Function

    ''' <summary>
    ''' Both paths are ignored; the cleaned text gathered in shorthand.txt.tmp becomes the new
    ''' strNonShorthandSource, and the pointer is reset only when shorthand.txt is opened again.
    ''' </summary>
    Private Sub StringVersion_Rename(ByVal OldPath As String, ByVal NewPath As String)
        Try
            strNonShorthandSource = strbdNonShorthandTMP.ToString 'x

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Positions are the same zero-based character indexes that Substring and IndexOf use in the
    ''' readers.
    ''' </summary>
    Private Sub StringVersion_Seek(ByVal FileNumber As Integer, ByVal Position As Long)
        'x geht auf Position... vor Print
        Select Case FileNumber
            Case intFileID_StringSource_BinaryInput
                intNonShorthandSourcePositionPointer = Position
            Case intFileID_StringSource_Input
                intNonShorthandSourcePositionPointer = Position
            Case intFileID_StringIn_Input
                intNonShorthandInPositionPointer = Position
            Case Else
                Throw New Exception("An exception has occurred. StringVersion_Seek(x,y) FileNumber: " & FileNumber.ToString)
        End Select
    End Sub

    Private Function StringVersion_Seek(ByVal FileNumber As Integer) As Long

        Select Case FileNumber
            Case intFileID_StringSource_BinaryInput
                Return intNonShorthandSourcePositionPointer
            Case intFileID_StringSource_Input
                Return intNonShorthandSourcePositionPointer
            Case intFileID_StringIn_Input
                Return intNonShorthandInPositionPointer
            Case Else
                Throw New Exception("An exception has occurred. StringVersion_Seek FileNumber: " & FileNumber.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Reads the next comma-separated field of strNonShorthandIn with no quote handling, e.g.
    ''' "ab,cd" yields "ab" (pointer 3), then "cd" (pointer -1), then "".
    ''' </summary>
    Private Sub StringVersion_Input(ByVal FileNumber As Integer, ByRef Value As String)

        Dim intEndeSatz As Integer

        Select Case FileNumber

            Case intFileID_StringIn_Input

                If intNonShorthandInPositionPointer < 0 Then
                    Value = ""
                Else

                    ' Starting at the pointer, the next comma ends the field; without one, the
                    ' rest of the text is the last field.
                    intEndeSatz = strNonShorthandIn.IndexOf(C_SEPERATOR, intNonShorthandInPositionPointer)
                    If intEndeSatz < 0 Then
                        Value = strNonShorthandIn.Substring(intNonShorthandInPositionPointer)
                        intNonShorthandInPositionPointer = -1
                    Else
                        Value = strNonShorthandIn.Substring(intNonShorthandInPositionPointer, intEndeSatz - intNonShorthandInPositionPointer)
                        ' Skips past the comma, so text ending in a comma leaves the pointer equal
                        ' to the length and EOF becomes True.
                        intNonShorthandInPositionPointer = intEndeSatz + 1
                    End If

                End If

            Case Else
                Throw New Exception("An exception has occurred. StringVersion_Input FileNumber: " & FileNumber.ToString)

        End Select

    End Sub

    ''' <summary>
    ''' Lines come from a real reader, a list or a CR LF split string, depending on mode and number;
    ''' callers must test EOF first, because reading past a list's end throws.
    ''' </summary>
    Public Function StringVersion_LineInput(ByVal FileNumber As Integer) As String

        Dim intTMP As Integer
        Dim zeilenendeIndex As Integer

        If boIsContracting Then

            Select Case FileNumber
                Case intFileID_StringExeptionals_Input
                    If ReaderExeptionals Is Nothing Then Return ""
                    ' ReadLine yields Nothing once the dictionary file is used up.
                    Return ReaderExeptionals.ReadLine()
                Case intFileID_StringExeptionals_TMP_Input
                    intTMP = intNonShorthandExceptionalsTMPCollectionPointer
                    intNonShorthandExceptionalsTMPCollectionPointer += 1
                    ' Item is read before any bounds check, so an index equal to Count throws
                    ' ArgumentOutOfRangeException out of this call.
                    Return arliNonShorthandExceptionalsTMP.Item(intTMP)

                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_LineInput Contract FileNumber: " & FileNumber.ToString)
            End Select

        Else

            Select Case FileNumber
                Case intFileID_StringSource_DecontractInput
                    intTMP = intShorthandSourcePositionPointer
                    If intShorthandSourcePositionPointer < 0 Then
                        Return ""

                    Else

                        'erreichte Zeilenende
                        zeilenendeIndex = strShorthandSource.IndexOf(ChrW(&HD) & ChrW(&HA), intShorthandSourcePositionPointer)
                        ' A lone LF is not a line end and stays inside the returned line; e.g.
                        ' "ab" CR LF "cd" yields "ab", pointer 4, then "cd", pointer -1.
                        If zeilenendeIndex < 0 Then 'kein Zeilenende mehr im Text enthalten, also nochmal die letzte Zeile extrahieren und zu einem Ende kommen
                            intShorthandSourcePositionPointer = -1 'nach der letzten Zeile gibt es keine Zeilenende mehr 
                            Return strShorthandSource.Substring(intTMP)
                        Else
                            ' The 2 skips over CR and LF, so text ending in CR LF leaves the
                            ' pointer equal to its length and EOF reports True.
                            intShorthandSourcePositionPointer = zeilenendeIndex + 2 'nach dem Zeilenende und V 3.3.4c ist der nächste Buchstabe der Anfang der nächsten Zeile
                            Return strShorthandSource.Substring(intTMP, zeilenendeIndex - intTMP)
                        End If
                    End If

                Case intFileID_StringExeptionalsWordparts_DecontractInput
                    If ReaderDecontractExeptionalsWordparts Is Nothing Then Return ""
                    Return ReaderDecontractExeptionalsWordparts.ReadLine()
                Case intFileID_StringExeptionals_DecontractInput
                    intTMP = intShorthandExceptionalsCollectionPointer
                    intShorthandExceptionalsCollectionPointer += 1
                    Return arliShorthandExceptionals.Item(intTMP)

                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_LineInput Decontract FileNumber: " & FileNumber.ToString)
            End Select

        End If

    End Function

    ''' <summary>
    ''' End is reached when a pointer is -1 or equals the text length, when a reader is missing or
    ''' at its end, or when the list index has reached Count.
    ''' </summary>
    Private Function StringVersion_EOF(ByVal FileNumber As Integer) As Boolean

        If boIsContracting Then

            Select Case FileNumber
                Case intFileID_StringIn_Input
                    If intNonShorthandInPositionPointer < 0 Then Return True
                    If intNonShorthandInPositionPointer = strNonShorthandIn.Length Then Return True
                    Return False

                Case intFileID_StringSource_Input
                    If intNonShorthandSourcePositionPointer < 0 Then Return True
                    If intNonShorthandSourcePositionPointer = strNonShorthandSource.Length Then Return True
                    Return False
                Case intFileID_StringExeptionals_Input
                    If ReaderExeptionals Is Nothing Then Return True
                    Return ReaderExeptionals.EndOfStream
                Case intFileID_StringExeptionals_TMP_Input
                    ' True once the read index has caught up with the number of entries, including
                    ' for an empty list.
                    If arliNonShorthandExceptionalsTMP.Count > intNonShorthandExceptionalsTMPCollectionPointer Then Return False Else Return True

                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_EOF FileNumber: " & FileNumber.ToString)
            End Select

        Else

            Select Case FileNumber
                Case intFileID_StringSource_DecontractInput
                    If intShorthandSourcePositionPointer < 0 Then Return True
                    ' Equality covers text ending in CR LF; the -1 case covers the final line
                    ' without one.
                    If intShorthandSourcePositionPointer = strShorthandSource.Length Then Return True
                    Return False


                Case intFileID_StringExeptionalsWordparts_DecontractInput
                    If ReaderDecontractExeptionalsWordparts Is Nothing Then Return True
                    Return ReaderDecontractExeptionalsWordparts.EndOfStream

                Case intFileID_StringExeptionals_DecontractInput
                    ' Same index rule as the contraction list: entries left means not at end.
                    If arliShorthandExceptionals.Count > intShorthandExceptionalsCollectionPointer Then Return False Else Return True

                Case Else
                    Throw New Exception("An exception has occurred. StringVersion_EOF Decontract FileNumber: " & FileNumber.ToString)
            End Select

        End If

    End Function


End Module
