' Stand-in for the product's sign-in service: the ASP.NET Roles provider over the Perfil and UtilizadorNoPerfil
' tables of the users database (UtilizadoresMaisPermissoes); a role is a Perfil by its Nome. Only what the library
' calls works: GetRolesForUser, AddUsersToRoles (Roles.AddUserToRole) and GetUsersInRole; every other member throws
' NotSupportedException.

Public Class UtilizadoresRoleProvider
    Inherits RoleProvider

    Private _ligacao As String

    Public Overrides Sub Initialize(name As String, config As NameValueCollection)
        MyBase.Initialize(name, config)
        _ligacao = Utilizadores.Ligacao(config)
    End Sub

    Private Shared Function Coluna(tabela As DataTable) As String()
        Return tabela.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    Public Overrides Function GetRolesForUser(username As String) As String()
        Return Coluna(Utilizadores.Ler(_ligacao, "SELECT Perfil.Nome FROM Perfil JOIN UtilizadorNoPerfil ON PK_Perfil = UtilizadorNoPerfil.FK_Perfil " &
                                                 "JOIN Utilizador ON PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador WHERE Utilizador.Login = @p0 ORDER BY Perfil.Nome", username))
    End Function

    Public Overrides Function GetUsersInRole(roleName As String) As String()
        Return Coluna(Utilizadores.Ler(_ligacao, "SELECT Utilizador.Login FROM Utilizador JOIN UtilizadorNoPerfil ON PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador " &
                                                 "JOIN Perfil ON PK_Perfil = UtilizadorNoPerfil.FK_Perfil WHERE Perfil.Nome = @p0 ORDER BY Utilizador.Login", roleName))
    End Function

    ''' <summary>Puts each user in each profile (once); a login or profile that is not stored is an error.</summary>
    Public Overrides Sub AddUsersToRoles(usernames As String(), roleNames As String())
        For Each perfil In roleNames
            Dim pkPerfil = Chave("SELECT PK_Perfil FROM Perfil WHERE Nome = @p0", perfil, "Perfil inexistente: ")
            For Each login In usernames
                Dim pkUtilizador = Chave("SELECT PK_Utilizador FROM Utilizador WHERE Login = @p0", login, "Utilizador inexistente: ")
                Utilizadores.Executar(_ligacao, "INSERT INTO UtilizadorNoPerfil (FK_Utilizador, FK_Perfil) SELECT @p0, @p1 FROM DUAL " &
                                                "WHERE NOT EXISTS (SELECT 1 FROM UtilizadorNoPerfil WHERE FK_Utilizador = @p0 AND FK_Perfil = @p1)", pkUtilizador, pkPerfil)
            Next
        Next
    End Sub

    Private Function Chave(sql As String, valor As String, erro As String) As Integer
        Dim tabela = Utilizadores.Ler(_ligacao, sql, valor)
        If tabela.Rows.Count = 0 Then Throw New ProviderException(erro & valor)
        Return CInt(tabela.Rows(0)(0))
    End Function

#Region "Not used by the library"

    Public Overrides Property ApplicationName As String
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function IsUserInRole(username As String, roleName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub CreateRole(roleName As String)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function DeleteRole(roleName As String, throwOnPopulatedRole As Boolean) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function RoleExists(roleName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub RemoveUsersFromRoles(usernames As String(), roleNames As String())
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function GetAllRoles() As String()
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersInRole(roleName As String, usernameToMatch As String) As String()
        Throw New NotSupportedException()
    End Function

#End Region

End Class
