Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.DALIMAGENS
Imports InovarMais.Core.Extensions.Collections

Namespace Services



    ''' <summary>
    ''' Builds, saves and soft-deletes messages exchanged between teachers, and lists the teachers
    ''' who can receive them. The listing pulls the teacher's received and sent notifications into
    ''' memory once, then groups them into conversation headers by counterpart and calendar day.
    ''' Saving writes one record per recipient, whose keys carry two ids joined by "#". Deleting
    ''' first writes a log copy and then sets the sender-side or recipient-side deleted flag, so a
    ''' record stays visible to the other party. The teacher list collapses professors sharing a tax
    ''' number into one entry.
    ''' </summary>
    Public Class NotificacoesService

        ''' <summary>
        ''' Returns all received groups ("R") first and then all sent groups ("E"), each block
        ''' ordered newest date first.
        ''' </summary>
        Public Function DaListaNotificacoesDoProfessor(ByVal idProfessorProf As Integer) As List(Of DTONotificacaoProfessor)
            Dim tempResults As New List(Of DTONotificacaoProfessor)
            Dim tabelaProfOrigem As DataTable
            Dim tabelaProfDestinatario As DataTable

            ' Both lists are loaded without the deleted filter; the lambdas below apply it per
            ' group against these in-memory lists.
            Dim notificacoesRecebidas = New NotificacaoProfessorCollection().Where(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional, idProfessorProf).Load.GetList()
            Dim notificacoesEnviadas = New NotificacaoProfessorCollection().Where(NotificacaoProfessor.Columns.Fk_ProfessorProfissional, idProfessorProf).Load.GetList()

            ' Each distinct row (date, sender ids) becomes one group header; rows the recipient
            ' deleted are excluded here and again in the in-memory filter.
            tabelaProfDestinatario = InovarDal.DALIDENT.DB.Select("Distinct " & NotificacaoProfessor.Columns.Data, NotificacaoProfessor.Columns.Fk_ProfessorAlunos, NotificacaoProfessor.Columns.Fk_ProfessorProfissional).From(NotificacaoProfessor.Schema).Where(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional).IsEqualTo(idProfessorProf).And(NotificacaoProfessor.Columns.ApagadoDestinatario).IsEqualTo(0).OrderDesc(NotificacaoProfessor.Columns.Data).ExecuteDataSet.Tables(0)

            tabelaProfOrigem = InovarDal.DALIDENT.DB.Select("Distinct " & NotificacaoProfessor.Columns.Data, NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioAlunos, NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional).From(NotificacaoProfessor.Schema).Where(NotificacaoProfessor.Columns.Fk_ProfessorProfissional).IsEqualTo(idProfessorProf).And(NotificacaoProfessor.Columns.Apagado).IsEqualTo(0).OrderDesc(NotificacaoProfessor.Columns.Data).ExecuteDataSet.Tables(0)


            ' CInt and CDate on each column mean a null sender id or date in any selected row
            ' would throw.
            For Each dr As DataRow In tabelaProfDestinatario.Rows
                Dim idProfAlunos As Integer = CInt(dr(NotificacaoProfessor.Columns.Fk_ProfessorAlunos))
                Dim dataGrupo As Date = CDate(dr(NotificacaoProfessor.Columns.Data))
                Dim idProfProf As Integer = CInt(dr(NotificacaoProfessor.Columns.Fk_ProfessorProfissional))

                Dim origens As List(Of NotificacaoProfessor)
                ' A non-zero professional id takes precedence as the group key; only when it is 0
                ' is the sender matched by the alunos id.
                If idProfProf <> 0 Then
                    origens = notificacoesRecebidas.FindAll(Function(x) x.Fk_ProfessorProfissional = idProfProf And x.Data.Date = dataGrupo.Date And x.ApagadoDestinatario = 0)
                Else
                    origens = notificacoesRecebidas.FindAll(Function(x) x.Fk_ProfessorAlunos = idProfAlunos And x.Data.Date = dataGrupo.Date And x.ApagadoDestinatario = 0)
                End If
                Dim ln As New List(Of DTONotificacoes)

                For Each n In origens
                    ' One attachment query per notification, used only to set the has-attachments
                    ' flag from its count.
                    Dim anexosNotificacao = New AnexosNotificacoesProfessoreCollection().Where(AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, n.Pk_NotificacaoProfessor).Load()

                    ln.Add(New DTONotificacoes(n.Pk_NotificacaoProfessor, n.Fk_ProfessorAlunos, n.Fk_ProfessorProfissional, n.Data, "R", (anexosNotificacao.Count > 0), n.Assunto, n.Notificacao, n.Hora))

                Next

                tempResults.Add(New DTONotificacaoProfessor(idProfAlunos, idProfProf, dataGrupo, "R", ln))

            Next
            ' Mirror of the received loop, keyed on the recipient columns and the sender-side
            ' Apagado flag.
            For Each dr As DataRow In tabelaProfOrigem.Rows
                Dim idProfAlunos As Integer = CInt(dr(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioAlunos))
                Dim dataGrupo As Date = CDate(dr(NotificacaoProfessor.Columns.Data))
                Dim idProfProf As Integer = CInt(dr(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional))

                Dim origens As List(Of NotificacaoProfessor)
                If idProfProf <> 0 Then
                    origens = notificacoesEnviadas.FindAll(Function(x) x.Fk_ProfessorDestinatarioProfissional = idProfProf And x.Data.Date = dataGrupo.Date And x.Apagado = 0)
                Else
                    origens = notificacoesEnviadas.FindAll(Function(x) x.Fk_ProfessorDestinatarioAlunos = idProfAlunos And x.Data.Date = dataGrupo.Date And x.Apagado = 0)
                End If
                Dim ln As New List(Of DTONotificacoes)

                For Each n In origens
                    Dim anexosNotificacao = New AnexosNotificacoesProfessoreCollection().Where(InovarRecorrenteDAL.DALIMAGENS.AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, n.Pk_NotificacaoProfessor).Load()

                    ln.Add(New DTONotificacoes(n.Pk_NotificacaoProfessor, n.Fk_ProfessorDestinatarioAlunos, n.Fk_ProfessorDestinatarioProfissional, n.Data, "E", (anexosNotificacao.Count > 0), n.Assunto, n.Notificacao, n.Hora))

                Next

                tempResults.Add(New DTONotificacaoProfessor(idProfAlunos, idProfProf, dataGrupo, "E", ln))

            Next

            ' Groups whose filter finds nothing are still returned, with an empty notification
            ' list.
            Return tempResults
        End Function


        ''' <summary>
        ''' Each key must be "alunosId#profissionalId" and each value the recipient's tax number;
        ''' returns the new primary keys in dictionary enumeration order.
        ''' </summary>
        Public Function GravaNotificacoes(ByVal listaIDsDocentes As Dictionary(Of String, String),
        ByVal assunto As String,
        ByVal notificacao As String,
        ByVal fkProfessorAlunos As Integer,
        ByVal fkProfessorPro As Integer,
        ByVal nif As String) As List(Of Integer)
            Dim toReturn As New List(Of Integer)

            For Each p As KeyValuePair(Of String, String) In listaIDsDocentes

                Dim prof = New NotificacaoProfessor(0)
                ' Example: key " 12 # 34 " yields 12 and 34 after Trim; a key without "#" throws
                ' IndexOutOfRange, and non-numeric parts make CInt throw.
                Dim fkProfDestinatarioAlunos As String = Trim(Split(p.Key, "#")(0))
                Dim fkProfDestinatarioProfissional As String = Trim(Split(p.Key, "#")(1))

                prof.Fk_ProfessorAlunos = fkProfessorAlunos
                prof.Fk_ProfessorProfissional = fkProfessorPro

                prof.Fk_ProfessorDestinatarioAlunos = CInt(fkProfDestinatarioAlunos)
                prof.Fk_ProfessorDestinatarioProfissional = CInt(fkProfDestinatarioProfissional)
                prof.NIFProfessor = nif
                prof.NIFProfessorDestinatario = p.Value
                prof.Assunto = assunto
                ' Only the date part is stored; the time of day goes into Hora.
                prof.Data = Now.Date
                prof.Notificacao = notificacao
                ' Minutes are zero-padded but hours are not, so 9:05 becomes "9:05" and 14:30
                ' becomes "14:30".
                prof.Hora = Now.Hour & ":" & CStr(IIf(Now.Minute < 10, "0", "")) & Now.Minute
                prof.Apagado = False
                prof.ApagadoDestinatario = False

                ' Each record is saved on its own, so an exception partway leaves the earlier
                ' recipients' records saved.
                prof.Save()
                toReturn.Add(prof.Pk_NotificacaoProfessor)
            Next

            Return toReturn
        End Function

        ''' <summary>
        ''' Soft delete: the record stays, flagged as deleted only for the side that asked.
        ''' </summary>
        Public Sub ApagaNotificacao(ByVal idNotificacao As Integer, ByVal idProfessor As Integer, ByVal ip As String, utilizador As String)
            'Criação de um log antes de alterar registo

            Dim prof = New NotificacaoProfessor(idNotificacao)
            ' The log copy is saved before the flag change, so a failure on the later save still
            ' leaves the log entry.
            Dim profLog As New NotificacaoApagadaProfessorLog
            profLog.Fk_NotificacaoProfessor = prof.Pk_NotificacaoProfessor
            profLog.Fk_ProfessorAlunos = prof.Fk_ProfessorAlunos
            profLog.Fk_ProfessorProfissional = prof.Fk_ProfessorProfissional
            profLog.Fk_ProfessorDestinatarioAlunos = prof.Fk_ProfessorDestinatarioAlunos
            profLog.Fk_ProfessorDestinatarioProfissional = prof.Fk_ProfessorDestinatarioProfissional
            profLog.NIFProfessor = prof.NIFProfessor
            profLog.NIFProfessorDestinatario = prof.NIFProfessorDestinatario
            profLog.Assunto = prof.Assunto
            profLog.Hora = prof.Hora
            profLog.Ip = ip
            profLog.Utilizador = utilizador
            profLog.Notificacao = prof.Notificacao
            profLog.Save()

            'Atualização final do objeto notificação
            Dim newprof = New NotificacaoProfessor(idNotificacao)

            ' Any id other than the sender's professional id, including an unrelated one, sets the
            ' recipient-side flag.
            If idProfessor = newprof.Fk_ProfessorProfissional Then
                newprof.Apagado = True
            Else
                newprof.ApagadoDestinatario = True
            End If
            newprof.Save()

        End Sub

        ''' <summary>
        ''' Returns True only if a full SELECT on D_Professor over the Ident connection succeeds;
        ''' the rows are discarded and any exception becomes False.
        ''' </summary>
        Public Function VerificaSeUsaInovarAlunos() As Boolean
            Dim query As String = "SELECT * FROM D_Professor"
            Try
                Dim dbb = New UtilService()
                Dim dt = dbb.GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, query).Tables(0)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Public Function DaListaProfessoresAlunosEProfissional() As List(Of DTOProfessoresNotificacoes)
            Dim toReturn As New List(Of DTOProfessoresNotificacoes)

            Dim deveImportarDocentes As Boolean = VerificaSeUsaInovarAlunos()

            Dim p = New ProfessorCollection().Load.GetList

            ' Pulls the tax-number column values from the loaded professors for the deduplication
            ' below.
            Dim pDis As List(Of String) = p.Distinct(Of String)(Professor.Columns.NumeroContribuinte).ToList

            Dim listaMostrada As New List(Of String)

            'Filtrar numeros de contribuinte que ja estao na lista para nao haver profs duplicados
            For Each d In pDis
                ' Keeps first-seen order while dropping repeated tax numbers, giving one entry per
                ' tax number.
                If listaMostrada.Contains(d) = False Then
                    listaMostrada.Add(d)
                End If
            Next

            For Each profProfissional As String In listaMostrada
                ' Professors with no tax number are skipped because they cannot be matched back.
                If profProfissional Is Nothing Then
                    Continue For
                End If

                ' With several professors sharing a tax number, Find returns the first in load
                ' order, so its id and name are used.
                Dim fun = p.Find(Function(x) x.NumeroContribuinte = profProfissional)
                Dim profId As Integer = 0
                Dim profEscola As Integer = 0
                Dim profnome As String = ""

                If fun IsNot Nothing Then
                    profId = fun.Pk_Professor
                    profnome = fun.Nome
                End If
                ' Entries whose matched professor has a blank or missing name are left out of the
                ' list.
                If Trim(profnome) = "" Then
                    Continue For
                End If


                ' The school id is always 0 here; the tax number is passed as the last field.
                toReturn.Add(New DTOProfessoresNotificacoes(profId, profEscola, profnome, profProfissional))
            Next

            Return toReturn
        End Function

    End Class
End Namespace
