' Certificate policy the loader installs for the whole process. A server certificate is accepted
' only when the reported problem code is zero, so any reported problem rejects the connection.
Imports System.Net
Imports System.Security
Imports System.Security.Cryptography.X509Certificates

Public Class TrustAllPolicy
    Implements ICertificatePolicy

    Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, ByVal certificate As X509Certificate, ByVal request As WebRequest, ByVal certificateProblem As Integer) As Boolean Implements ICertificatePolicy.CheckValidationResult
        Dim trusted As Boolean = (certificateProblem = 0)
        ' Trust only certificates without problems
        Return trusted
    End Function
End Class
