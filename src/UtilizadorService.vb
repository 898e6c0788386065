Imports System.Web.Security
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL
''' <summary>
''' Creates membership users for teachers, links them to professor records, stores display names in
''' NomesUtilizadores and records access sessions in ControloAcesso.
''' </summary>
Public Class UtilizadorService
    ''' <summary>
    ''' Role membership is tested with Contains on the returned array, so the role name must match
    ''' exactly, including case.
    ''' </summary>
    Const PERFIL_DOCENTE As String = "Pessoal Docente"

    Private Sub CheckUnificacaoPerfilInovarPessoalInovarAlunos(pkUtilizador As Integer)
        'PASSO INTERMEDIO PARA UNIFICAR INOVAR PESSOAL COM INOVAR ALUNOS
        Dim u = Membership.GetUser(pkUtilizador)

        If (u IsNot Nothing) Then
            Dim userRoles = Roles.GetRolesForUser(u.UserName)
            If Not userRoles.Contains(PERFIL_DOCENTE) Then
                Roles.AddUserToRole(u.UserName, PERFIL_DOCENTE)
            End If
        End If
    End Sub

    Private Function CheckProfessorJaTemPerfilDocente(pkProfessor As Integer) As Boolean

        ' The link row is loaded by professor. Its Fk_Utilizador is then resolved through
        ' InovarMembership's named provider, so the result is False when no user exists there.
        Dim ligUser As New DALIDENT.LigacaoUtilizadorProfessor(DALIDENT.LigacaoUtilizadorProfessor.Columns.Fk_Professor, pkProfessor)

        Dim u = InovarMembership.GetUser(ligUser.Fk_Utilizador)
        If u Is Nothing Then
            Return False
        End If
        Dim userRoles = Roles.GetRolesForUser(u.UserName)
        Return userRoles.Contains(PERFIL_DOCENTE)

    End Function

    ''' <summary>
    ''' For each teacher without a login, this creates a user, grants the docente role, writes the
    ''' name row and queues a link row. The queued link rows are saved together after the loop.
    ''' </summary>
    Private Sub CriaUsers(profs As DALIDENT.ProfessorCollection, userLog As String, ip As String)

        Dim lPks As New DALIDENT.LigacaoUtilizadorProfessorCollection

        Dim DService As New Services.DocenteService

        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        For Each prof In profs

            Dim NumID As String = prof.NumID
            'se não existe numero Id a apresentar no contexto professor ent apresenta o numero contribuinte
            If NumID = "0" Or NumID = "" Then
                NumID = prof.NumeroContribuinte
            End If

            ' The existence check uses the default provider, while creation uses
            ' InovarMembership's named provider.
            If DService.VerificaSeLoginExistente(NumID) = True Then
                'se o login já existir, logo já existe o user para esse professor!
            Else

                Dim email As String = If(prof.Email <> "", prof.Email, "no.email@nowhere.com")

                ' The login also serves as the initial password.
                Dim mU = InovarMembership.CreateUser(NumID, NumID, email)

                Dim ligUser As New DALIDENT.LigacaoUtilizadorProfessor

                Roles.AddUserToRole(mU.UserName, PERFIL_DOCENTE)

                ligUser.Fk_Professor = prof.Pk_Professor
                ligUser.Fk_Utilizador = mU.ProviderUserKey

                lPks.Add(ligUser)

                ' The name row is written right away, while the link row waits for BatchSave. If
                ' an error occurs mid-loop, users created earlier keep their role and name but get
                ' no saved link.
                SetNameUser(ligUser.Fk_Utilizador, prof.Nome)

            End If

        Next

        ' All queued links are saved at once, with the audit text "user|IP:ip".
        lPks.BatchSave(userLog & "|IP:" & ip)

    End Sub

    ''' <summary>
    ''' The password and email are used only when the user has to be created. The name is then
    ''' written against the resulting provider key.
    ''' </summary>
    Private Sub SetNameUser(login As String, pass As String, name As String, email As String)
        Dim u = InovarMembership.GetUser(login)
        ' OrElse keeps CInt from running on a Nothing user.
        If u Is Nothing OrElse CInt(u.ProviderUserKey) = 0 Then
            u = InovarMembership.CreateUser(login, pass, If(email <> "", email, "no.email@nowhere.com"))
        End If
        SetNameUser(u.ProviderUserKey, name)
    End Sub

    Private Sub SetNameUser(pkUser As Integer, name As String)
        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        ' Deleting before inserting leaves at most one row for the user from this path. The two
        ' statements run as separate calls.
        InovarMais.Core.SQL.X(connStringUtilizadores, "DELETE NomesUtilizadores WHERE FK_Utilizador = {0}".FormatWith(pkUser))
        InovarMais.Core.SQL.X(connStringUtilizadores, "INSERT INTO NomesUtilizadores (FK_Utilizador, Nome, CreatedOn) VALUES ({0}, '{1}', GETDATE())".FormatWith(pkUser, name.EscapeToSql))
    End Sub


    Public Sub DeleteOrphanUsers(user As String, ip As String)

        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        ' The query selects users with neither a role membership nor a name row.
        Using utilz = InovarMais.Core.SQL.Q(connStringUtilizadores, "select Utilizador.* from Utilizador left join UtilizadorNoPerfil on PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador left join NomesUtilizadores on PK_Utilizador = NomesUtilizadores.FK_Utilizador where PK_NomeUtilizador is null and PK_UtilizadorNoPerfil is null")

            Dim ids = utilz.Distinct("PK_Utilizador")

            ' A placeholder 0 guarantees the In filter below always receives at least one value.
            If ids.Count = 0 Then
                ids.Add(0)
            End If

            ' These are the orphan candidates that are still linked to a professor.
            Dim users = New DALIDENT.LigacaoUtilizadorProfessorCollection().Where(DALIDENT.LigacaoUtilizadorProfessor.Columns.Fk_Utilizador, SubSonic.Comparison.In, ids).Load()

            For Each u In users

                ' Select returns an array, so removing rows inside the loop leaves the iteration
                ' intact. Linked users are dropped so that only unlinked orphans remain to delete.
                For Each row As DataRow In utilz.Select("PK_Utilizador = " & u.Fk_Utilizador)
                    utilz.Rows.Remove(row)
                Next
                utilz.AcceptChanges()
            Next

            utilz.TableName = "Utilizador"

            'se encontrou 1 professor com perfil e sem nome falar, significa q já foi criado o user no inovar recorrente
            'se adicionasse ao webconfig de Raltezo o Provider Inovateca, tb podia apagar o user no Inovateca
            InovarMais.Core.SQL.X(connStringUtilizadores, "DELETE Utilizador WHERE PK_Utilizador IN " & RecorrenteService.Services.UtilService.BuildIN(utilz.Distinct("PK_Utilizador"), ""))

        End Using

    End Sub

    ''' <summary>
    ''' Maps each user that appears in ControloAcesso to NomeUtilizador. Grouping on id and name
    ''' yields one row per user, and the ContainsKey check guards the Add against a repeated id.
    ''' </summary>
    Public Function DaListaUtilizadoresUsaramPrograma() As Dictionary(Of Integer, String)
        Dim dict As New Dictionary(Of Integer, String)

        ' PK_ControloAcesso, Fk_Utilizador, TipoUtilizador, EnderecoIP, DataEntrada, DataSaida

        Dim dados As DataTable = DAL.DB.Select(New SubSonic.Aggregate(DAL.Utilizador.Pk_UtilizadorColumn, "IDUtilizador", SubSonic.AggregateFunction.GroupBy), New SubSonic.Aggregate(DAL.Utilizador.NomeUtilizadorColumn, "NomeUtilizador", SubSonic.AggregateFunction.GroupBy)).From(DAL.ControloAcesso.Schema).InnerJoin(DAL.Utilizador.Pk_UtilizadorColumn, DAL.ControloAcesso.Fk_UtilizadorColumn).OrderAsc(DAL.Utilizador.Columns.NomeUtilizador).ExecuteDataSet.Tables(0)

        For Each dr As DataRow In dados.Rows
            If Not dict.ContainsKey(dr("IDUtilizador")) Then
                dict.Add(dr("IDUTilizador"), dr("NomeUtilizador"))
            End If
        Next

        Return dict

    End Function

    ''' <summary>
    ''' Returns every access row, newest first. All names are resolved in a single batched lookup.
    ''' </summary>
    Public Function DaListaAcessos() As List(Of DALDTOs.DTOControloAcesso)

        Dim lst As New List(Of DALDTOs.DTOControloAcesso)

        ' PK_ControloAcesso, Fk_Utilizador, TipoUtilizador, EnderecoIP, DataEntrada, DataSaida

        Dim dados As DataTable = DAL.DB.Select().From(DAL.ControloAcesso.Schema).OrderDesc(DAL.ControloAcesso.Columns.DataEntrada).ExecuteDataSet.Tables(0)

        ' Passing distinct user ids lets the name lookup run once for the whole table instead of
        ' once per row.
        Dim dict = GetListNomeUtilizador(dados.Distinct(DAL.ControloAcesso.Columns.Fk_Utilizador))

        For Each dr As DataRow In dados.Rows
            Dim tipo As String = ""
            Dim IP As String = ""
            ' A null date shows as "--". A non-null date is converted to a string by implicit
            ' conversion.
            Dim dtEntrada As String = "--"
            Dim dtSaida As String = "--"
            ' A null Fk_Utilizador becomes 0, and 0 is the id then used for the name lookup.
            Dim IDUtilizador As Integer = 0

            '13/01/2011 16:55:57

            If dr("DataEntrada") IsNot DBNull.Value Then
                dtEntrada = dr("DataEntrada")
            End If

            If dr("DataSaida") IsNot DBNull.Value Then
                dtSaida = dr("DataSaida")
            End If


            If dr("TipoUtilizador") IsNot DBNull.Value Then
                tipo = dr("TipoUtilizador")
            End If

            If dr("EnderecoIP") IsNot DBNull.Value Then
                IP = dr("EnderecoIP")
            End If

            If dr(DAL.ControloAcesso.Columns.Fk_Utilizador) IsNot DBNull.Value Then
                IDUtilizador = dr(DAL.ControloAcesso.Columns.Fk_Utilizador)
            End If

            lst.Add(New DALDTOs.DTOControloAcesso(dr("PK_ControloAcesso"), IDUtilizador, tipo, dict.Try(IDUtilizador), IP, dtEntrada, dtSaida))

        Next

        Return lst

    End Function

    ''' <summary>
    ''' Does the same as DaListaAcessos, filtered to one user. The id comes from the parameter
    ''' rather than from each row.
    ''' </summary>
    Public Function DaListaAcessosUtilizador(IDUtilizador As Integer) As List(Of DALDTOs.DTOControloAcesso)

        Dim lst As New List(Of DALDTOs.DTOControloAcesso)

        ' PK_ControloAcesso, Fk_Utilizador, TipoUtilizador, EnderecoIP, DataEntrada, DataSaida

        Dim dados As DataTable = DAL.DB.Select().From(DAL.ControloAcesso.Schema).Where(DAL.ControloAcesso.Columns.Fk_Utilizador).IsEqualTo(IDUtilizador).OrderDesc(DAL.ControloAcesso.Columns.DataEntrada).ExecuteDataSet.Tables(0)

        Dim dict = GetListNomeUtilizador(New Integer() {IDUtilizador}.ToList)

        For Each dr As DataRow In dados.Rows
            Dim tipo As String = ""
            Dim IP As String = ""
            Dim dtEntrada As String = "--"
            Dim dtSaida As String = "--"

            '13/01/2011 16:55:57

            If dr("DataEntrada") IsNot DBNull.Value Then
                dtEntrada = dr("DataEntrada")
            End If

            If dr("DataSaida") IsNot DBNull.Value Then
                dtSaida = dr("DataSaida")
            End If


            If dr("TipoUtilizador") IsNot DBNull.Value Then
                tipo = dr("TipoUtilizador")
            End If

            If dr("EnderecoIP") IsNot DBNull.Value Then
                IP = dr("EnderecoIP")
            End If

            lst.Add(New DALDTOs.DTOControloAcesso(dr("PK_ControloAcesso"), IDUtilizador, tipo, dict.Try(IDUtilizador), IP, dtEntrada, dtSaida))

        Next

        Return lst

    End Function

    Public Function GetNomeUtilizador(idUtilizador As Integer) As String

        'caso venha a ser usado no inovar central então à partida tem que ir para a conf
        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        ' Returns an empty string unless the user is linked to a professor. When it is linked, the
        ' name still comes from NomesUtilizadores and not from the professor record, unlike
        ' GetListNomeUtilizador.
        Dim tmp As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Professor FROM D_LigacaoUtilizadorProfessor WHERE FK_Utilizador = " & idUtilizador)

        If tmp.Rows.Count = 0 Then
            Return ""
        End If

        tmp = InovarMais.Core.SQL.Q(connStringUtilizadores, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador = " & idUtilizador)


        If tmp.Rows.Count > 0 Then
            Return tmp.Rows(0).Try("Nome", "")
        End If

        Return ""

    End Function

    Public Function GetListNomeUtilizador(lIDUtilizador As List(Of Integer)) As Dictionary(Of Integer, String)

        Dim connStringUtilizadores = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        ' Both queries use the same IN list of user ids.
        Dim tmp As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Utilizador, FK_Professor FROM D_LigacaoUtilizadorProfessor WHERE FK_Utilizador IN " & Services.UtilService.BuildIN(lIDUtilizador, ""))

        Dim BD_Ident As Boolean = True

        If tmp.Rows.Count = 0 Then
            BD_Ident = False
        End If
        ' Users with no teacher link take their name from NomesUtilizadores.
        Dim tmpNomes As DataTable = InovarMais.Core.SQL.Q(connStringUtilizadores, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador IN " & Services.UtilService.BuildIN(lIDUtilizador, ""))

        Dim dict As New Dictionary(Of Integer, String)

        ' Professor names are written first and take precedence. For ids {5, 9} where 5 links to
        ' professor 40 named "Ana" and 9 has only a name row "Rui", the result is {5: "Ana", 9:
        ' "Rui"}.
        If BD_Ident Then
            Dim lProfs = tmp.Distinct("FK_Professor")

            Dim Profs = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, lProfs).Load.GetList

            Dim IDProf As Integer = 0
            Dim Prof As DALIDENT.Professor = Nothing
            For Each dr As DataRow In tmp.Rows
                Dim IDUtil = dr.Try("FK_Utilizador", 0)
                IDProf = dr.Try("FK_Professor", 0)
                Prof = Profs.Find(Function(x) x.Pk_Professor = IDProf)
                ' A link whose professor record no longer exists is skipped, so that user may
                ' still be named from NomesUtilizadores below.
                If Prof Is Nothing Then
                    Continue For
                End If
                ' If one user is linked to several professors, the last row read wins.
                dict(IDUtil) = Prof.Nome
            Next

        End If
        Dim nome As String = ""
        For Each dr As DataRow In tmpNomes.Rows
            Dim IDUtil = dr.Try("FK_Utilizador", 0)
            nome = dr.Try("Nome", "")
            ' A name row only fills ids that are still missing, so it never overrides a professor
            ' name.
            If Not dict.ContainsKey(IDUtil) Then dict(IDUtil) = nome
        Next

        Return dict

    End Function

    ''' <summary>
    ''' These are the professor ids that already have a user link.
    ''' </summary>
    Public Function GetListIDProfsComUtilizador() As List(Of Integer)
        Dim tableT As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Professor FROM D_LigacaoUtilizadorProfessor")

        Return tableT.Distinct("FK_Professor")
    End Function

    ''' <summary>
    ''' Opens an access session stamped with the current time. The returned key is what
    ''' GravaRegistoSaidaUtilizador expects in order to close it.
    ''' </summary>
    Public Function GravaRegistoEntradaUtilizador(IDUtilizador As Integer, TipoUtilizador As String, EnderecoIP As String) As Integer

        Dim cntr As New DAL.ControloAcesso(0)

        cntr.Fk_Utilizador = IDUtilizador
        cntr.TipoUtilizador = TipoUtilizador
        cntr.EnderecoIP = EnderecoIP
        cntr.DataEntrada = Date.Now

        cntr.Save()

        Return cntr.Pk_ControloAcesso

    End Function

    Public Sub GravaRegistoSaidaUtilizador(IDControloAcesso As Integer)

        ' The row is loaded by its key and only DataSaida is set, so closing the same session
        ' again overwrites the exit time.
        Dim cntr As New DAL.ControloAcesso(IDControloAcesso)

        cntr.DataSaida = Date.Now

        cntr.Save()

    End Sub

    Public Function checkUtilizadorInovar(Login As String, Passw As String) As Boolean
        ' The support account's password hash is a setting of the host; with none set, nobody passes.
        Dim hashInovar As String = System.Configuration.ConfigurationManager.AppSettings("HashUtilizadorInovar")
        ' The login comparison ignores case, but the hash comparison does not. Because ToSHA256
        ' emits lowercase hex, the stored setting must be the 64-character lowercase form. And
        ' does not short-circuit, so the password is hashed on every call, and a Nothing password
        ' throws inside GetBytes.
        If UCase(Login) = "INOVAR" And Not String.IsNullOrEmpty(hashInovar) And ToSHA256(Passw) = hashInovar Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text. The 32-byte digest becomes 64 lowercase hex characters,
    ''' two per byte through "x2".
    ''' </summary>
    Private Function ToSHA256(txt As String) As String
        Dim valoractual As String = ""
        Using sha256Hash As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()

            ' Convert the input string to a byte array and compute the hash. 
            Dim data As Byte() = sha256Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(txt))

            ' Create a new Stringbuilder to collect the bytes and create a string. 
            Dim sBuilder As New System.Text.StringBuilder()

            ' Loop through each byte of the hashed data and format each one as a hexadecimal string. 
            Dim i As Integer
            For i = 0 To data.Length - 1
                sBuilder.Append(data(i).ToString("x2"))
            Next i

            ' Return the hexadecimal string. 
            valoractual = sBuilder.ToString()
        End Using
        Return valoractual
    End Function


End Class
