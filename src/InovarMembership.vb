Imports System.Web.Security
Imports InovarMais.Core.Extensions.Data
Public Class InovarMembership

    ''' <summary>
    ''' The provider is looked up by this name in the configured Membership.Providers collection,
    ''' not taken from the default provider.
    ''' </summary>
    Public Const PROVIDER_NAME As String = "InovarTruncaturaMembershipProvider"

    ''' <summary>
    ''' This is resolved once, when the class is first used, and every method here goes through it.
    ''' The provider must be registered under PROVIDER_NAME, because the collection indexer yields
    ''' Nothing for an unknown name.
    ''' </summary>
    Private Shared I9Provider As MembershipProvider = Membership.Providers(PROVIDER_NAME)

#Region "low level"


    Public Shared Function GetUser(login As String) As MembershipUser

        ' Passing False for userIsOnline reads the user without touching its last-activity
        ' timestamp.
        Dim u = I9Provider.GetUser(login, False)

        Return u

    End Function

    Public Shared Function GetUser(userId As Integer) As MembershipUser

        ' The integer is passed as the provider user key, so it must match the provider's
        ' ProviderUserKey and not a login.
        Dim u = I9Provider.GetUser(userId, False)

        Return u

    End Function

    Public Shared Function CreateUser(login As String,
                                      password As String,
                                      email As String
                                      ) As MembershipUser

        Dim status As MembershipCreateStatus

        ' A null email becomes an empty string. The question and answer are blank, the account is
        ' approved, and the provider assigns the key. The status is never inspected, so a failed
        ' creation shows up only as whatever the provider returns.
        Dim u = I9Provider.CreateUser(login, password, If(email, ""), "", "", True, Nothing, status)

        Return u

    End Function


    Public Shared Sub UpdateUser(user As MembershipUser)

        I9Provider.UpdateUser(user)

    End Sub

    Public Shared Function GetAllUsers() As MembershipUserCollection

        Dim total As Integer

        ' Only the first page of 10000 users is returned, and the total count is discarded.
        Dim list = I9Provider.GetAllUsers(0, 10000, total)

        Return list

    End Function

    Public Shared Function GetAllUsersInRole(role As String) As IEnumerable(Of MembershipUser)

        ' Role names come from the default Roles provider, but users come from I9Provider. The
        ' query is lazy, so each GetUser runs only when the result is enumerated.
        Return From x In Roles.GetUsersInRole(role) Select I9Provider.GetUser(x, False)

    End Function

#End Region

#Region "high level"

    Public Shared Sub DeleteUser(pkUtilizador As Integer)
        Dim u = GetUser(pkUtilizador)

        If u IsNot Nothing Then
            ' A missing user is a no-op. Passing False keeps related data.
            I9Provider.DeleteUser(u.UserName, False)
        End If
    End Sub

    'copiar para Raltezo
    Public Shared Function GetUserName(pkUtilizador As Integer) As String

        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        Dim dt = InovarMais.Core.SQL.Q(connStringUtilizadores, "select Nome from NomesUtilizadores where fk_utilizador = " & pkUtilizador)

        ' The empty string is the fallback handed to FirstCell for a user with no name row.
        Return dt.FirstCell("")

    End Function

#End Region

End Class
