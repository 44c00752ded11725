''' <summary>
''' One grade-2 translator offered by a ProntoGrade2*.dll: its name, what it can do and the
''' functions that do it.
''' </summary>
Public Class GradeTwo
    ''' <summary>
    ''' The three delegate types share one shape, text in and text out; each instance holds one
    ''' function of each type, fixed at construction.
    ''' </summary>
    Public Delegate Function fnContract(ByVal text As String) As String
    Public Delegate Function fnDecontract(ByVal text As String) As String
    Public Delegate Function fnParseBeforeContract(ByVal text As String) As String

    ''' <summary>
    ''' Name, the capability flags and the three functions are read-only, set once by the
    ''' constructor and never changed afterwards.
    ''' </summary>
    Public ReadOnly Name As String
    Public ReadOnly canContract As Boolean
    Public ReadOnly canDecontract As Boolean
    Public ReadOnly DecontractWholeWordsOnly As Boolean
    Private ReadOnly _contract As fnContract
    Private ReadOnly _decontract As fnDecontract
    Private ReadOnly _parse As fnParseBeforeContract

    ''' <summary>
    ''' The parse function may be Nothing, which DoParse treats as no parsing; the constructor
    ''' stores every argument as given, without checks.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal canContract As Boolean, ByVal canDecontract As Boolean, ByVal DecontractWholeWordsOnly As Boolean, _
                   ByVal Contract As fnContract, ByVal Decontract As fnDecontract, ByVal ParseBeforeContract As fnParseBeforeContract)
        Me.Name = Name
        Me.canContract = canContract
        Me.canDecontract = canDecontract
        Me.DecontractWholeWordsOnly = DecontractWholeWordsOnly
        _contract = Contract
        _decontract = Decontract
        _parse = ParseBeforeContract
    End Sub

    ''' <summary>
    ''' DoContract and DoDecontract pass the text straight to the stored function and return its
    ''' result unchanged; the capability flags are not consulted here.
    ''' </summary>
    Public Function DoContract(ByVal text As String) As String
        Return _contract(text)
    End Function

    Public Function DoDecontract(ByVal text As String) As String
        Return _decontract(text)
    End Function

    ''' <summary>Without a parse function the text goes to contraction unchanged.</summary>
    Public Function DoParse(ByVal text As String) As String
        If _parse Is Nothing Then Return text
        Return _parse(text)
    End Function

    ''' <summary>
    ''' Lists and combo boxes holding GradeTwo objects display this name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
