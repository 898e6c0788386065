''' <summary>
''' Tests user accounts kept in the Utilizadores, Ident and Recorrente databases, each test building
''' its rows with DbTest.Insert on emptied tables and checking results through service calls and
''' direct queries. It covers InovarMembership's create, read, update, delete and role listing;
''' display names resolved through teacher links; removal of users left with no name, profile or
''' teacher; access-log entries and exits; the support login check; and the import of active
''' teachers into Recorrente. Display names depend on two sources: a teacher link in Ident takes
''' priority over the name stored in the users database.
''' </summary>
Public Class UtilizadoresTests
    Inherits DbTest

    Private ReadOnly _service As New UtilizadorService()

    Private Shared Function Logins() As String()
        ' Sorting by login makes the assertions independent of insertion order and of the key
        ' values.
        Return Rows("Utilizadores", "SELECT Login FROM Utilizador ORDER BY Login").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub UsersAreCreatedReadUpdatedListedByRoleAndDeleted()
        Dim ana = InovarMembership.CreateUser("ana", "segredo", "ana@escola.pt")
        Dim rui = InovarMembership.CreateUser("rui", "outra", Nothing)
        ' ProviderUserKey is expected to equal the row's primary key as read from the table.
        Assert.Equal(Scalar("Utilizadores", "SELECT PK_Utilizador FROM Utilizador WHERE Login = 'ana'"), ana.ProviderUserKey)
        Assert.Equal("rui", InovarMembership.GetUser(CInt(rui.ProviderUserKey)).UserName)

        ana.Email = "ana.silva@escola.pt"
        InovarMembership.UpdateUser(ana)
        Assert.Equal("ana.silva@escola.pt", InovarMembership.GetUser("ana").Email)
        Assert.Equal({"ana", "rui"}, InovarMembership.GetAllUsers().Cast(Of MembershipUser).Select(Function(u) u.UserName))

        Dim perfil = Insert("Utilizadores", "Perfil", "Nome", "Pessoal Docente")
        ' Profile membership is given only by the UtilizadorNoPerfil link row, so only rui is in
        ' the role.
        Insert("Utilizadores", "UtilizadorNoPerfil", "FK_Utilizador", rui.ProviderUserKey, "FK_Perfil", perfil)
        Assert.Equal({"rui"}, InovarMembership.GetAllUsersInRole("Pessoal Docente").Select(Function(u) u.UserName))

        InovarMembership.DeleteUser(CInt(ana.ProviderUserKey))
        ' Deleting a key that does not exist (999) must not throw and must leave the other users
        ' alone.
        InovarMembership.DeleteUser(999)
        Assert.Null(InovarMembership.GetUser("ana"))
        Assert.Equal({"rui"}, Logins())
    End Sub

    <Fact>
    Public Sub ALoginExistsOnlyWhenStored()
        Insert("Utilizadores", "Utilizador", "Login", "123456789", "Password", "x")
        Dim docentes As New DocenteService()
        Assert.True(docentes.VerificaSeLoginExistente("123456789"))
        Assert.False(docentes.VerificaSeLoginExistente("987654321"))
    End Sub

    <Fact>
    Public Sub DisplayNamesOfUsersLinkedToTeachers()
        Dim prof = Insert("Ident", "D_Professor", "Nome", "Maria Lopes", "Apagado", 0)
        ' User key 7 needs no Utilizador row; the link and the name rows are matched by number
        ' only.
        Insert("Ident", "D_LigacaoUtilizadorProfessor", "FK_Professor", prof, "FK_Utilizador", 7)
        Insert("Utilizadores", "NomesUtilizadores", "FK_Utilizador", 7, "Nome", "Maria")
        Insert("Utilizadores", "NomesUtilizadores", "FK_Utilizador", 8, "Nome", "Secretaria")

        ' Resolved singly, user 7 gets the users-database name "Maria". In the list below, the
        ' teacher link makes it "Maria Lopes".
        Assert.Equal("Maria", InovarMembership.GetUserName(7))
        Assert.Equal("Maria", _service.GetNomeUtilizador(7))
        ' A user without a teacher link in the same list keeps the name from the users database.
        Dim nomes = _service.GetListNomeUtilizador({7, 8}.ToList())
        Assert.Equal({"Maria Lopes", "Secretaria"}, {nomes(7), nomes(8)})
        Assert.Equal({prof}, _service.GetListIDProfsComUtilizador())
    End Sub

    <Fact>
    Public Sub WithoutTeacherLinksNamesComeFromTheUsersDatabase()
        Insert("Utilizadores", "NomesUtilizadores", "FK_Utilizador", 8, "Nome", "Secretaria")
        ' User 9 has no name in either database, so it is left out of the dictionary. GetUserName
        ' gives "" for it.
        Dim nomes = _service.GetListNomeUtilizador({8, 9}.ToList())
        Assert.Equal("Secretaria", Assert.Single(nomes).Value)
        Assert.Empty(_service.GetListNomeUtilizador(New List(Of Integer)))
        Assert.Equal("", InovarMembership.GetUserName(9))
    End Sub

    <Fact>
    Public Sub OnlyUsersWithoutProfileNameOrTeacherAreDeleted()
        ' Four users: "orfao" has no links at all, and each of the others is kept alive by exactly
        ' one kind of link. The profile key 1 needs no Perfil row.
        Insert("Utilizadores", "Utilizador", "Login", "orfao")
        Dim comNome = Insert("Utilizadores", "Utilizador", "Login", "nome")
        Insert("Utilizadores", "NomesUtilizadores", "FK_Utilizador", comNome, "Nome", "Ana")
        Dim comPerfil = Insert("Utilizadores", "Utilizador", "Login", "perfil")
        Insert("Utilizadores", "UtilizadorNoPerfil", "FK_Utilizador", comPerfil, "FK_Perfil", 1)
        Dim docente = Insert("Utilizadores", "Utilizador", "Login", "docente")
        Insert("Ident", "D_LigacaoUtilizadorProfessor", "FK_Professor", 3, "FK_Utilizador", docente)

        _service.DeleteOrphanUsers("admin", "127.0.0.1")
        Assert.Equal({"docente", "nome", "perfil"}, Logins())
    End Sub

    <Fact>
    Public Sub WithNoOrphanLeftNothingIsDeleted()
        Dim docente = Insert("Utilizadores", "Utilizador", "Login", "docente")
        Insert("Ident", "D_LigacaoUtilizadorProfessor", "FK_Professor", 3, "FK_Utilizador", docente)
        _service.DeleteOrphanUsers("admin", "127.0.0.1")
        Assert.Equal({"docente"}, Logins())
    End Sub

    <Fact>
    Public Sub EntriesAndExitsAreLoggedAndListed()
        ' Explicit keys 5 and 6 make the access rows and the teacher link refer to known users.
        Insert("Recorrente", "RM_Utilizador", "PK_Utilizador", 5, "NomeUtilizador", "Ana", "Login", "ana")
        Insert("Recorrente", "RM_Utilizador", "PK_Utilizador", 6, "NomeUtilizador", "Rui", "Login", "rui")
        Dim prof = Insert("Ident", "D_Professor", "Nome", "Ana Reis")
        Insert("Ident", "D_LigacaoUtilizadorProfessor", "FK_Professor", prof, "FK_Utilizador", 5)
        ' An older access with no exit, used to check the "--" placeholder and the date format.
        Insert("Recorrente", "RM_ControloAcesso", "FK_Utilizador", 5, "TipoUtilizador", "Docente", "EnderecoIP", "10.0.0.4", "DataEntrada", New Date(2020, 1, 5, 9, 0, 0))

        Dim entrada = _service.GravaRegistoEntradaUtilizador(5, "Docente", "10.0.0.5")
        _service.GravaRegistoSaidaUtilizador(entrada)

        ' The newer entry is expected first, then the 2020 one.
        Dim acessos = _service.DaListaAcessos()
        Assert.Equal(2, acessos.Count)
        Assert.Equal(entrada, acessos(0).PK_ControloAcesso)
        Assert.Equal("10.0.0.5", acessos(0).EnderecoIP)
        ' The listed name comes from the teacher link ("Ana Reis"), not from RM_Utilizador
        ' ("Ana").
        Assert.Equal("Ana Reis", acessos(0).NomeUtilizador)
        Assert.NotEqual("--", acessos(0).DataSaida)
        ' The date is formatted as dd/MM/yyyy HH:mm:ss, following the pt-PT culture that DbTest
        ' sets.
        Assert.Equal("05/01/2020 09:00:00", acessos(1).DataEntrada)
        Assert.Equal("--", acessos(1).DataSaida)

        Assert.Equal(2, _service.DaListaAcessosUtilizador(5).Count)
        Assert.Empty(_service.DaListaAcessosUtilizador(6))
        Dim usaram = Assert.Single(_service.DaListaUtilizadoresUsaramPrograma())
        Assert.Equal(5, usaram.Key)
        ' Here the name comes from RM_Utilizador, so it stays "Ana".
        Assert.Equal("Ana", usaram.Value)
    End Sub

    <Fact>
    Public Sub TheSupportLoginPassesOnlyWithThePasswordWhoseHashIsConfigured()
        Assert.False(_service.checkUtilizadorInovar("INOVAR", "INOVAR"))
        Assert.False(_service.checkUtilizadorInovar("ana", "apoio-2026"))
        ' Only the lowercase login with the matching password passes. The uppercase login with
        ' another password, or another login with the right password, fails.
        Assert.True(_service.checkUtilizadorInovar("inovar", "apoio-2026"))
    End Sub

    <Fact>
    Public Sub TeachersAreImportedOnceWithTheirLogins()
        Dim util = Insert("Utilizadores", "Utilizador", "Login", "mlopes", "Password", "pw1", "Email", "outro@escola.pt")
        Dim maria = Insert("Ident", "D_Professor", "Nome", "Maria Lopes", "NomeReduzido", "Maria", "NumeroContribuinte", "111111111", "NumID", "CC1", "Email", "maria@escola.pt", "Apagado", 0)
        Insert("Ident", "D_LigacaoUtilizadorProfessor", "FK_Professor", maria, "FK_Utilizador", util)
        Insert("Ident", "D_Professor", "Nome", "João Sá", "NumeroContribuinte", "222222222", "NumID", "CC2", "Telefone", "912000000", "Apagado", 0)

        Dim importacao As New ImpProfessores()
        ' The result is the number of teachers imported followed by "#".
        Assert.Equal("2#", importacao.ImportDocentesAlunosParaProfissional("500000000"))
        Dim users = Rows("Recorrente", "SELECT P.Nome, P.Telefone, P.CreatedBy, U.NomeUtilizador, U.Login, U.Password, U.Email, E.FK_Perfil FROM P_Professor P " &
                                       "JOIN RM_Utilizador U ON U.FK_Professor = P.PK_Professor JOIN RM_UtilizadorEmPerfil E ON E.FK_Utilizador = U.PK_Utilizador ORDER BY P.Nome")
        Dim joao = users.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray()
        ' Index 5, the password, is skipped. João has no account, so the NumID becomes his login,
        ' a fixed default email is used and profile 2 is assigned.
        Assert.Equal({"João Sá", "912000000", "INOVAR-TRUNCATURA", "João Sá", "CC2", "no.email@nowhere.com", "2"}, joao.Where(Function(v, i) i <> 5))
        ' A teacher without an account gets a random password, not the tax number.
        Assert.Equal(10, joao(5).Length)
        Assert.NotEqual("222222222", joao(5))
        ' Maria's existing account keeps its login and password, but her email comes from the
        ' teacher row, not from the account.
        Assert.Equal({"Maria Lopes", "", "INOVAR-TRUNCATURA", "Maria Lopes", "mlopes", "pw1", "maria@escola.pt", "2"}, users.Rows(1).ItemArray.Select(Function(v) CStr(v)))

        ' A second run imports nothing, and no further profile links are added.
        Assert.Equal("0#", importacao.ImportDocentesAlunosParaProfissional("500000000"))
        Assert.Equal(2L, Scalar("Recorrente", "SELECT COUNT(*) FROM RM_UtilizadorEmPerfil"))
    End Sub

    <Fact>
    Public Sub OnlyActiveTeachersWithANewNIFOrANewNameUnderTheSchoolNIFAreImported()
        Insert("Ident", "D_Professor", "Nome", "Apagada", "NumeroContribuinte", "333333333", "Apagado", 1)
        Insert("Ident", "D_Professor", "Nome", "Sem NIF", "NumeroContribuinte", "", "Apagado", 0)
        Insert("Ident", "D_Professor", "Nome", "Rui Sá", "NumeroContribuinte", "444444444", "Apagado", 0)
        Insert("Recorrente", "P_Professor", "Nome", "Rui de Sá", "NumeroContribuinte", "444444444")
        Insert("Ident", "D_Professor", "Nome", "Ana Costa", "NumeroContribuinte", "500000000", "Apagado", 0)
        Insert("Recorrente", "P_Professor", "Nome", "Outra", "NumeroContribuinte", "500000000")

        ' Only Ana Costa is imported. "Apagada" is deleted, "Sem NIF" has an empty NIF and Rui's
        ' NIF already exists. Ana shares the school NIF with "Outra", but under a different name.
        Assert.Equal("1#", New ImpProfessores().ImportDocentesAlunosParaProfissional("500000000"))
        Assert.Equal({"Ana Costa", "Outra", "Rui de Sá"}, Rows("Recorrente", "SELECT Nome FROM P_Professor ORDER BY Nome").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Assert.Equal("Ana Costa", Scalar("Recorrente", "SELECT P.Nome FROM RM_Utilizador U JOIN P_Professor P ON P.PK_Professor = U.FK_Professor"))
    End Sub
End Class
