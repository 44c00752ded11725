' Wraps the service's provider records in an application type and defines a certificate policy.
' TranslationProvider copies the record's name and turns each language code into a Language, and
' its ToString returns the name so list controls can show it. TrustAllCertificatePolicy answers
' the certificate checks of System.Net.
Imports QuaneRexTranslator.EVVELIOTranslator

Public Class TranslationProvider
    Private pName As String
    Private pLanguages As List(Of Language)

    Public ReadOnly Property Name As String
        Get
            Return pName
        End Get
    End Property
    Public ReadOnly Property Languages As List(Of Language)
        Get
            Return pLanguages
        End Get
    End Property

    ''' <summary>
    ''' Values are copied once, so later changes to prov are not seen. In Visual Basic, a For Each
    ''' over a Nothing languages array throws a NullReferenceException, and the language order stays
    ''' as the service sent it.
    ''' </summary>
    Public Sub New(ByVal prov As provider)
        pName = prov.name
        pLanguages = New List(Of Language)
        For Each lang As String In prov.languages
            pLanguages.Add(New Language(lang))
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

Public Class TrustAllCertificatePolicy : Implements System.Net.ICertificatePolicy
    Private password, userName As String
    Public Function CheckValidationResult( _
            ByVal srvPoint As System.Net.ServicePoint, _
            ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
            ByVal request As System.Net.WebRequest, _
            ByVal certificateProblem As Integer) As Boolean Implements System.Net.ICertificatePolicy.CheckValidationResult
        ' Accepts a certificate only when no validation problem was reported. Any nonzero problem
        ' code makes this return False, and the certificate is rejected.
        Return certificateProblem = 0
    End Function
    Public WriteOnly Property Pass() As String
        Set(ByVal value As String)
            password = value
        End Set
    End Property
    Public WriteOnly Property User() As String
        Set(ByVal value As String)
            userName = value
        End Set
    End Property
End Class
