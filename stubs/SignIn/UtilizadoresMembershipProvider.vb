' Stand-in for the product's sign-in service: the ASP.NET Membership provider over the Utilizador table of the users
' database (UtilizadoresMaisPermissoes), with PK_Utilizador as the provider key. Only what the library calls works:
' GetUser (by login and by key), CreateUser, UpdateUser (the e-mail), GetAllUsers and DeleteUser. It knows no users
' but those stored in the table; every other member throws NotSupportedException.

Public Class UtilizadoresMembershipProvider
    Inherits MembershipProvider

    Private _ligacao As String

    Public Overrides Sub Initialize(name As String, config As NameValueCollection)
        MyBase.Initialize(name, config)
        _ligacao = Utilizadores.Ligacao(config)
    End Sub

    Private Function Utilizador(linha As DataRow) As MembershipUser
        Return New MembershipUser(Name, CStr(linha("Login")), CInt(linha("PK_Utilizador")), If(TypeOf linha("Email") Is String, CStr(linha("Email")), Nothing),
                                  Nothing, Nothing, True, False, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue)
    End Function

    Private Function Primeiro(tabela As DataTable) As MembershipUser
        If tabela.Rows.Count = 0 Then Return Nothing
        Return Utilizador(tabela.Rows(0))
    End Function

    ''' <summary>
    ''' userIsOnline is ignored by both GetUser overloads, and no last-activity time is stored,
    ''' whereas the Membership contract has GetUser with True stamp the user's last activity.
    ''' </summary>
    Public Overrides Function GetUser(username As String, userIsOnline As Boolean) As MembershipUser
        Return Primeiro(Utilizadores.Ler(_ligacao, "SELECT PK_Utilizador, Login, Email FROM Utilizador WHERE Login = @p0", username))
    End Function

    Public Overrides Function GetUser(providerUserKey As Object, userIsOnline As Boolean) As MembershipUser
        Return Primeiro(Utilizadores.Ler(_ligacao, "SELECT PK_Utilizador, Login, Email FROM Utilizador WHERE PK_Utilizador = @p0", Convert.ToInt32(providerUserKey)))
    End Function

    ''' <summary>Stores a new login with its password and e-mail (the question, answer and key are not kept); Nothing with
    ''' status DuplicateUserName when the login is taken, InvalidUserName/InvalidPassword when one is blank.</summary>
    Public Overrides Function CreateUser(username As String, password As String, email As String, passwordQuestion As String, passwordAnswer As String, isApproved As Boolean, providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
        If String.IsNullOrWhiteSpace(username) Then
            status = MembershipCreateStatus.InvalidUserName
            Return Nothing
        End If
        If String.IsNullOrEmpty(password) Then
            status = MembershipCreateStatus.InvalidPassword
            Return Nothing
        End If
        If GetUser(username, False) IsNot Nothing Then
            status = MembershipCreateStatus.DuplicateUserName
            Return Nothing
        End If
        ' isApproved is never stored, and every user reads back approved because Utilizador fixes
        ' that flag, whereas under the Membership contract a user created unapproved cannot be
        ' validated.
        Dim chave = Utilizadores.Inserir(_ligacao, "INSERT INTO Utilizador (Login, Password, Email) VALUES (@p0, @p1, @p2)", username, password, email)
        status = MembershipCreateStatus.Success
        Return GetUser(chave, False)
    End Function

    ''' <summary>Writes the user's e-mail (the one detail of a MembershipUser the table keeps).</summary>
    Public Overrides Sub UpdateUser(user As MembershipUser)
        ' Comment, IsApproved and the login and activity dates of the user passed in are dropped
        ' here, though the Membership contract has UpdateUser store them as well.
        If Utilizadores.Executar(_ligacao, "UPDATE Utilizador SET Email = @p0 WHERE PK_Utilizador = @p1", user.Email, Convert.ToInt32(user.ProviderUserKey)) = 0 Then
            Throw New ProviderException("Utilizador inexistente: " & user.UserName)
        End If
    End Sub

    Public Overrides Function GetAllUsers(pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        totalRecords = CInt(Utilizadores.Ler(_ligacao, "SELECT COUNT(*) FROM Utilizador").Rows(0)(0))
        Dim lista As New MembershipUserCollection()
        For Each linha As DataRow In Utilizadores.Ler(_ligacao, "SELECT PK_Utilizador, Login, Email FROM Utilizador ORDER BY Login LIMIT @p0 OFFSET @p1", pageSize, pageIndex * pageSize).Rows
            lista.Add(Utilizador(linha))
        Next
        Return lista
    End Function

    ''' <summary>Deletes the login; with deleteAllRelatedData also its profiles and name.</summary>
    Public Overrides Function DeleteUser(username As String, deleteAllRelatedData As Boolean) As Boolean
        Dim u = GetUser(username, False)
        If u Is Nothing Then Return False
        If deleteAllRelatedData Then
            Utilizadores.Executar(_ligacao, "DELETE FROM UtilizadorNoPerfil WHERE FK_Utilizador = @p0", u.ProviderUserKey)
            Utilizadores.Executar(_ligacao, "DELETE FROM NomesUtilizadores WHERE FK_Utilizador = @p0", u.ProviderUserKey)
        End If
        Return Utilizadores.Executar(_ligacao, "DELETE FROM Utilizador WHERE PK_Utilizador = @p0", u.ProviderUserKey) > 0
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

    Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property EnablePasswordReset As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordAttemptWindow As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides Function ChangePasswordQuestionAndAnswer(username As String, password As String, newPasswordQuestion As String, newPasswordAnswer As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePassword(username As String, oldPassword As String, newPassword As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ResetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ValidateUser(username As String, password As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function UnlockUser(userName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUserNameByEmail(email As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfUsersOnline() As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByName(usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByEmail(emailToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

#End Region

End Class
