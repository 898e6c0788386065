' Stand-in for the product's sign-in service (ASP.NET Membership and Roles providers over its users database), which
' can't be had here: the users, profiles and names live in the tables of the UtilizadoresMaisPermissoes database that
' the library's own SQL reads (Utilizador, Perfil, UtilizadorNoPerfil, NomesUtilizadores), reached through the
' database stand-in (DbBridge). The provider key of a user is its PK_Utilizador (an Integer).

''' <summary>The users database and the SQL the providers run on it (values always as parameters).</summary>
Friend NotInheritable Class Utilizadores

    ''' <summary>The connection string: the appSettings entry named by the provider's "connectionSetting" attribute.</summary>
    Public Shared Function Ligacao(config As NameValueCollection) As String
        Dim chave = config("connectionSetting")
        If String.IsNullOrEmpty(chave) Then Throw New ProviderException("connectionSetting em falta")
        Dim valor = ConfigurationManager.AppSettings(chave)
        If String.IsNullOrEmpty(valor) Then Throw New ProviderException("appSettings '" & chave & "' em falta")
        Return valor
    End Function

    Public Shared Function Ler(ligacao As String, sql As String, ParamArray valores As Object()) As DataTable
        Return DbBridge.GetDataSet(ligacao, sql, Parametros(valores)).Tables(0)
    End Function

    Public Shared Function Executar(ligacao As String, sql As String, ParamArray valores As Object()) As Integer
        Return DbBridge.Execute(ligacao, sql, Parametros(valores))
    End Function

    Public Shared Function Inserir(ligacao As String, sql As String, ParamArray valores As Object()) As Integer
        Return CInt(DbBridge.Insert(ligacao, sql, Parametros(valores)))
    End Function

    ''' <summary>@p0, @p1, ... for the values in order.</summary>
    Private Shared Function Parametros(valores As Object()) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)
        For i = 0 To valores.Length - 1
            result.Add("@p" & i, valores(i))
        Next
        Return result
    End Function

End Class
