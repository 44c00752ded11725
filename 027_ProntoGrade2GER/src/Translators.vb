Imports Pronto.GradeTwo

Public Class Translators
    'Declarations
    Private Shared MyTranslators As ArrayList

    Public Shared Function init() As ArrayList
        MyInit()
        Return MyTranslators
    End Function

    Public Shared Function GetTranslators() As Collections.Generic.List(Of Pronto.BrailleCoding.BrailleCodeObject)
        MyInit()
        Return BrailleServicesGER.MyBrlTranslators
    End Function


    'Initialization
    Private Shared Sub MyInit()
        ' Static flag: the setup runs only once, whichever of init or GetTranslators is called
        ' first.
        Static boIsinit As Boolean = False
        If boIsinit Then Exit Sub
        boIsinit = True

        ' The dictionaries must be loaded before the translator objects that call into
        ' KurzschriftD are created.
        KurzschriftD.Initialize(Pronto.Strings.Pathes.User)
        MyTranslators = New ArrayList
        MyTranslators.Add( _
            New Pronto.GradeTwo("Kurzschrift Deutsch", True, True, True, _
                                AddressOf Contract, AddressOf Decontract, AddressOf ParseBeforeContract) _
        )
        BrailleServicesGER.Init()
    End Sub

    Private Shared Function Contract(ByVal text As String) As String
        Dim result As String = ""
        KurzschriftD.ContractText(text, result)
        Return result
    End Function

    Private Shared Function Decontract(ByVal text As String) As String
        Dim strVert As String = ""
        ' An empty text stays empty (the added word alone would come back as "und").
        If text.Trim() = "" Then Return text
        ' On ajoute un mot parce que sinon le dernier mot n'est pas décontracté
        Dim tempText As String = text & " u"
        KurzschriftD.DecontractText(tempText, strVert)
        ' On supprime l'espace ajouté au début
        If strVert.StartsWith(" ") Then strVert = strVert.Substring(1)
        If strVert.EndsWith(vbCrLf) Then strVert = strVert.Substring(0, strVert.Length - 2)
        Return strVert
    End Function

    Friend Shared Function ParseBeforeContract(ByVal text As String) As String
        Return text
    End Function

End Class
