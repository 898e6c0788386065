' Copies teachers from one database (the Ident connection) into the P_Professor table of another
' (the Recorrente connection), and gives each new teacher a user account and a profile. The work
' starts in ImportDocentesAlunosParaProfissional: it takes the server name from the Ident
' connection string, builds a connection string for the users database, and runs
' ImportaNaoDocentes. It then walks the teachers, skipping those whose tax number already exists
' in the target. Each inserted teacher is passed from InsereProfessor to
' InsereProfessorUtilizador, which creates an RM_Utilizador row only if the teacher has none yet.
' The result is a string with the number of teachers inserted, a '#' and any error text.
Imports System
Imports System.Data
Imports System.Linq
Imports System.Web

Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL

Imports SubSonic

Namespace Services
Public Class ImpProfessores

    Public Function ImportDocentesAlunosParaProfissional(ByVal NIFEscola As String) As String
        'Nome do servidor
        Dim nomeServidor As String = GetServerName

        'Aqui inseriu-se os docentes que são identificados pelo numero contribuinte
        Dim conn As String
        Dim conn0 As String
        Dim count As Integer = 0

        conn0 = "Data Source=" & nomeServidor & "; Database=UtilizadoresMaisPermissoes; Integrated Security=true;"

        conn = "Data Source=" & nomeServidor & "; Database=UtilizadoresMaisPermissoes; User ID=DB_USER_PLACEHOLDER; password=DB_PASSWORD_PLACEHOLDER; Integrated Security=false;"

        Try
            ' The query only serves as a connection probe. If it fails, conn0 is switched to the
            ' SQL-login string, and every later call that uses conn0 gets that string.
            UtilService.ExecuteSQL(conn0, "USE master SELECT name FROM sysdatabases WHERE name = 'UtilizadoresMaisPermissoes'")
        Catch ex As Exception
            conn0 = conn
        End Try

        Try
            'importar nao docentes
            ImportaNaoDocentes(conn0)

            ' Only teachers that are not deleted and have a non-empty tax number are read. The
            ' LEFT OUTER JOIN keeps teachers that have no linked user, with FK_Utilizador null.
            Dim dtP As System.Data.DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT D_Professor.PK_Professor, D_Professor.Nome, D_Professor.NomeReduzido, D_Professor.NumeroContribuinte, D_Professor.Email, D_Professor.Telefone, D_Professor.NumID, D_LigacaoUtilizadorProfessor.FK_Utilizador" + _
                                                 " FROM D_Professor LEFT OUTER JOIN D_LigacaoUtilizadorProfessor ON D_Professor.PK_Professor = D_LigacaoUtilizadorProfessor.FK_Professor" + _
                                                 " WHERE (Apagado = 0) AND (NOT NumeroContribuinte IS NULL) AND (NumeroContribuinte <> '')" + _
                                                 " ORDER BY Nome")
            For Each rowALN As System.Data.DataRow In dtP.Rows

                ' Apostrophes in names become spaces, and in e-mails they are removed. Example:
                ' "D'Arc" becomes "D Arc".
                Dim _Nome As String = Replace(rowALN.Try("Nome", ""), "'", " ")
                Dim _NumContribuinte As String = rowALN.Try("NumeroContribuinte", "")

                ' Existing teachers are left as they are, so running the import again does not
                ' duplicate them.
                If VerificaDocenteJaExiste(NIFEscola, _NumContribuinte, _Nome, SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente) Then
                Else
                    Dim _NomeRed As String = Replace(rowALN.Try("NomeReduzido"), "'", " ")
                    Dim _Email As String = Replace(rowALN.Try("Email", ""), "'", "")
                    Dim _Tele As String = rowALN.Try("Telefone", "")
                    Dim _CC As String = rowALN.Try("NumID", "")
                    ' Teachers with no linked user get 0 here. The user lookup in
                    ' InsereProfessorUtilizador then searches for PK_Utilizador 0.
                    Dim _Idutilizador As Integer = rowALN.Try("FK_Utilizador", 0)

                    InsereProfessor(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, _
                                    conn0, SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, _
                                    rowALN.Try("PK_Professor", 0), _
                                    _Nome, _
                                    _NomeRed, _NumContribuinte, _
                                    _Email, _Tele, _CC, _Idutilizador)

                    ' Only insertions are counted, not skipped teachers.
                    count += 1
                End If
            Next
        Catch ex As Exception
            ' On error, the count so far is returned with the message and stack trace after the
            ' '#'. Teachers inserted before the failure remain in the target database.
            Return count & "#" & ex.Message & vbCrLf & ex.StackTrace.ToString
        End Try

        ' On success, the text after the '#' is empty, for example "3#".
        Return count & "#"

    End Function

    ''' <summary>
    ''' Splits the connection string on ';' and returns the first part that contains "Data Source=",
    ''' with that text removed regardless of case. Example: "Data Source=SRV1;Initial Catalog=X"
    ''' gives "SRV1".
    ''' </summary>
    Private Function GetServerName() As String
        Dim cnStr As String = SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident
        Dim arrStr() As String = Split(cnStr, ";")

        Dim i As Integer
        Dim serverToUse As String

        For i = 0 To arrStr.Count - 1
            If InStr(UCase(arrStr(i)), UCase("Data Source=")) > 0 Then
                serverToUse = Replace(arrStr(i), "Data Source=", "", , , CompareMethod.Text)
                Return serverToUse
            End If
        Next

        ' When no Data Source part is found, the empty string is returned and the built connection
        ' strings have no server name.
        Return ""
    End Function

    Private Function VerificaDocenteJaExiste(ByVal NIFEscola As String, ByVal NIF As String, ByVal Nome As String, ByVal connectionStringFinal As String) As Boolean
        Dim sqlSel As String = ""
        ' A teacher whose tax number equals the school's own must also match by name, so several
        ' such teachers can be told apart. Otherwise the tax number alone decides.
        If NIF = NIFEscola Then
            sqlSel = "SELECT PK_professor FROM P_Professor WHERE (NumeroContribuinte = '" & Replace(NIF, "'", "''") & "') AND (Nome = '" & Replace(Nome, "'", "''") & "') GROUP BY PK_Professor"
        Else
            sqlSel = "SELECT PK_professor FROM P_Professor WHERE (NumeroContribuinte = '" & Replace(NIF, "'", "''") & "') GROUP BY PK_Professor"
        End If

        Dim dt As System.Data.DataTable = InovarMais.Core.SQL.Q(connectionStringFinal, sqlSel)

        ' Any matching row counts as existing.
        If dt.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Inserts the teacher as not deleted, not external and with FK_Escola 1. It then re-reads the
    ''' row to get its new key and creates the user account.
    ''' </summary>
    Private Sub InsereProfessor(ByVal connectionStringFinal As String, ByVal connectionStringUtilFinal As String, ByVal connectionStringIdentFinal As String, ByVal IDProfIdent As Integer, ByVal Nome As String, ByVal NomeR As String, ByVal NIF As String, ByVal Email As String, ByVal Telefone As String, ByVal BI As String, ByVal FKUtilizadorAlunos As Integer)
        Dim sqlIns As String

        sqlIns = "INSERT INTO P_Professor (" & _
                     " Nome, NomeReduzido, NumeroContribuinte, Email, Apagado, FK_Escola, CreatedOn, CreatedBy, ModifiedOn, ModifiedBy, Telefone, NumBI, ProfessorExterno) "

        '13 VALORES
        sqlIns += "VALUES ('" & Replace(Nome, "'", "''") & "', '" & Replace(NomeR, "'", "''") & "', '" & Replace(NIF, "'", "''") & "', '" & Replace(Email, "'", "''") & "', 0, 1, " & _
        "CONVERT(DATETIME,'" & Date.Now.ToString("dd-MM-yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "', 105), '" & "INOVAR-TRUNCATURA" & "', CONVERT(DATETIME,'" & Date.Now.ToString("dd-MM-yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "', 105), '" & "INOVAR-TRUNCATURA" & "', '" & Replace(Telefone, "'", "''") & "', '" & Replace(BI, "'", "''") & "', 0)"

        ' The two timestamps use the dd-MM-yyyy HH:mm:ss format together with style 105, so the
        ' day-month-year order is parsed the same way whatever the culture of either the server or
        ' the application.
        InovarMais.Core.SQL.X(connectionStringFinal, sqlIns)

        ' The new key is found again by tax number, so the lookup also returns earlier teachers
        ' that have the same number.
        Dim sqlSelect As String = "SELECT PK_professor" & _
     " FROM P_Professor" & _
     " WHERE (NumeroContribuinte = '" & Replace(NIF, "'", "''") & "')" & _
     " GROUP BY PK_Professor"

        Dim dt As System.Data.DataTable = InovarMais.Core.SQL.Q(connectionStringFinal, sqlSelect)


        If dt.Rows.Count = 0 Then
            Return
        End If

        If dt.Rows(0)(0) Is DBNull.Value Then
            Return
        End If

        ' MAX picks the highest key with that tax number, which is taken to be the row just
        ' inserted.
        InsereProfessorUtilizador(connectionStringFinal, connectionStringUtilFinal, connectionStringIdentFinal, dt.Compute("MAX(PK_professor)", ""), IDProfIdent, Nome, BI, NIF, Email, FKUtilizadorAlunos)
    End Sub

    ''' <summary>
    ''' Reuses the login and password of the teacher's existing user in the users database when
    ''' there is one. Otherwise the ID number becomes the login and a password is generated. The
    ''' account is created only once per teacher.
    ''' </summary>
    Private Sub InsereProfessorUtilizador(ByVal connectionStringFinal As String, ByVal connectionStringUtilFinal As String, ByVal connectionStringIdentFinal As String, ByVal IDProfessorProf As Integer, ByVal IDProfIdent As Integer, ByVal NomeProfessor As String, ByVal BI As String, ByVal CF As String, ByVal E_Mail As String, ByVal FKUtilizadorAlunos As Integer)
        Dim sSql As String = ""
        Dim Login As String = ""
        Dim Pw As String = ""
        Dim NombeUtilizador As String = ""
        Dim Email As String = "no.email@nowhere.com"

        ' A blank e-mail falls back to a fixed default address.
        If Trim(E_Mail) <> "" Then Email = E_Mail

        Dim sqlSelectUtilizac As String = "SELECT Login, Password, Email" & _
                                                    " FROM Utilizador" & _
                                                    " WHERE (PK_Utilizador = " & FKUtilizadorAlunos & ")" & _
                                                    " GROUP BY  Login, Password, Email"

        ' Only the first row's Login and Password are used, and null columns leave them empty.
        Dim dt As System.Data.DataTable = InovarMais.Core.SQL.Q(connectionStringUtilFinal, sqlSelectUtilizac)

        If dt.Rows.Count <> 0 Then
            If dt.Rows(0)(0) IsNot DBNull.Value Then Login = dt.Rows(0)(0)
            If dt.Rows(0)(1) IsNot DBNull.Value Then Pw = dt.Rows(0)(1)
        End If

        ' Example: a teacher with no linked user and ID number 12345678 gets the login 12345678.
        If Trim(Login) = "" Then Login = BI
        ' A new account gets a random password, not the teacher's tax number.
        If Trim(Pw) = "" Then Pw = System.Web.Security.Membership.GeneratePassword(10, 0)
        NombeUtilizador = NomeProfessor

        Dim IdUtilProfissional As Integer = 0
        IdUtilProfissional = DaIDUtilizadorProfissional(IDProfessorProf, connectionStringFinal)

        ' A teacher who already has an RM_Utilizador row is left unchanged, which keeps re-runs
        ' from creating duplicate accounts.
        If IdUtilProfissional = 0 Then
            'insere na tabela rm_utilizador
            sSql = "INSERT INTO RM_Utilizador (FK_Professor, NomeUtilizador, Login, Password, Email, Escola) " & _
                   "VALUES (" & IDProfessorProf & ", '" & Replace(NombeUtilizador, "'", "''") & "', '" & Replace(Login, "'", "''") & "', '" & Replace(Pw, "'", "''") & "', '" & Replace(Email, "'", "''") & "', 1)"
            UtilService.ExecuteSQL(connectionStringFinal, sSql)

            ' The new user's key is re-read by teacher. If the insert did not produce a row, no
            ' profile is linked.
            Dim FKUtilizador As Integer = DaIDUtilizadorProfissional(IDProfessorProf, connectionStringFinal)
            If FKUtilizador = 0 Then
                Return
            End If

            ' Every account created here is linked to profile 2.
            sSql = "INSERT INTO  RM_UtilizadorEmPerfil (FK_Utilizador, FK_Perfil)" & _
                        " VALUES (" & FKUtilizador & ", " & 2 & ")"
            InovarMais.Core.SQL.X(connectionStringFinal, sSql)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first PK_Utilizador linked to the teacher, or 0 when none exists. The callers
    ''' treat 0 as having no account.
    ''' </summary>
    Private Function DaIDUtilizadorProfissional(ByVal IDProfessorProf As Integer, ByVal connectionStringFinal As String) As Integer
        Dim sqlSelect As String = "SELECT PK_Utilizador" & _
                                  " FROM RM_Utilizador" & _
                                  " WHERE (FK_Professor = " & IDProfessorProf & ")" & _
                                  " GROUP BY PK_Utilizador"

        Dim dt As System.Data.DataTable = InovarMais.Core.SQL.Q(connectionStringFinal, sqlSelect)

        If dt.Rows.Count = 0 Then
            Return 0
        End If

        ' Try gives 0 if the value is null.
        Return dt.Rows(0).Try("PK_Utilizador", 0)
    End Function

    ''' <summary>
    ''' For each row read from the users database, a login that is missing from rm_utilizador is
    ''' created with the Serviços Administrativos profile.
    ''' </summary>
    Private Sub ImportaNaoDocentes(ByVal cnnUtilizadores As String)
        Dim dataUtil As System.Data.DataTable = InovarMais.Core.SQL.Q(cnnUtilizadores, "")

        ' The profile is looked up once, by its designation, before the loop.
        Dim perfilServicosAdmin As New InovarRecorrenteDAL.DAL.Perfil(InovarRecorrenteDAL.DAL.Perfil.Columns.Designacao, "Serviços Administrativos")

        For Each rowU As DataRow In dataUtil.Rows
            Dim login As String = rowU.Try(Of String)("login", "")
            Dim password As String = rowU.Try(Of String)("Password", "")
            Dim email As String = rowU.Try(Of String)("Email", "")

            ' Logins that already exist are skipped, so earlier imports and later re-runs do not
            ' duplicate users.
            If verificaSeLogInExiste(login) = True Then

            Else
                CriaUtilizador(login, password, email, perfilServicosAdmin.Pk_Perfil)
            End If
        Next
    End Sub


    Private Function verificaSeLogInExiste(ByVal login As String) As Boolean
        Dim str As String = "select * from rm_utilizador where login = '" & Replace(login, "'", "''") & "'"

        Dim dtLogIn As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, str)

        Return dtLogIn.Rows.Count > 0
    End Function

    ''' <summary>
    ''' The user is saved first so that Pk_Utilizador is assigned before the profile link that
    ''' refers to it is saved.
    ''' </summary>
    Private Sub CriaUtilizador(ByVal login As String, ByVal pw As String, ByVal email As String, ByVal idPerfil As Integer)
        Dim u As New InovarRecorrenteDAL.DAL.Utilizador
        u.Login = login
        u.Password = pw
        u.Email = email
        u.Save()

        Dim urp As New InovarRecorrenteDAL.DAL.UtilizadorEmPerfil
        urp.Fk_Perfil = idPerfil
        urp.Fk_Utilizador = u.Pk_Utilizador
        urp.Save()

    End Sub

End Class
End Namespace
