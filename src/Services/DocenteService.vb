Imports System.Web.Security

Namespace Services
Public Class DocenteService

    'poderá ir para Raltezo no futuro
    Public Function VerificaSeLoginExistente(login As String) As Boolean
        ' This goes through the default Membership provider, not InovarMembership's named
        ' provider.
        Dim user As MembershipUser = Membership.GetUser(login)
        If user Is Nothing Then
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
