Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Public Class MyPolicy
    Implements ICertificatePolicy

    ''' <summary>
    ''' Returns True only when the reported problem code is 0, so a certificate with any reported
    ''' problem is refused.
    ''' </summary>
    Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, ByVal cert As X509Certificate, ByVal request As WebRequest, ByVal certificateProblem As Integer) As Boolean Implements ICertificatePolicy.CheckValidationResult
        Return certificateProblem = 0
    End Function
End Class
