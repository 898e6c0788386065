' Builds the data tables for two printed maps: a list of a year's enrolled students with their
' class and situation, and per-room lists of students registered for a recovery exam. Both methods
' query enrolment rows joined through shift and curricular offer to the curricular matrix and
' class. They resolve student identity through DaIdentAlunos. They override the enrolment
' situation with SituacaoModuloService.GetSitacao whenever that returns a non-zero code. The Turma
' column holds the class designation and the situation description joined by "##".
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Linq
Imports SubSonic
Imports InovarMais.Core.Extensions.Data

Namespace Services
Partial Public Class ImpressoesServicesNew


    ''' <summary>
    ''' Returns one table with a row per distinct combination of student, situation, class, year,
    ''' option group and discipline. A student enrolled in several disciplines can therefore appear
    ''' more than once.
    ''' </summary>
    Public Function ImprimirMapa24(ByVal pkDisciplina As Integer, ByVal anoLectivo As Integer, ByVal periodo As Integer) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Numero", GetType(Integer))
        dt.Columns.Add("Nome", GetType(String))
        dt.Columns.Add("Turma", GetType(String))
        dt.AcceptChanges()

        ' Fk_Aluno and Designacao are aliased so the rows can be read by those plain names below.
        ' Enrolment lines whose situation is 2, 3 or 5 are excluded.
        Dim queryAlunos As SqlQuery = DB.Select(String.Concat("DISTINCT ", Matricula.Columns.Fk_Aluno, " Fk_Aluno"), LinhaMatricula.Columns.Fk_SituacaoMatricula,
                                                String.Concat(Turma.Columns.Designacao, " Designacao"), Turma.Columns.Fk_Ano, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar,
                                                MatrizCurricular.Columns.Fk_Disciplina) _
        .From(Matricula.Schema) _
        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
        .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
        .Where(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
        .And(LinhaMatricula.Columns.Fk_SituacaoMatricula).NotIn(2, 3, 5)

        ' A pkDisciplina of 0 keeps every discipline of the year.
        If pkDisciplina <> 0 Then
            queryAlunos.And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(pkDisciplina)
        End If


        Dim dtAlunos As DataTable = queryAlunos.ExecuteDataSet().Tables(0)


        Dim idsAlunos As List(Of Integer) = dtAlunos.Distinct("Fk_Aluno").ToList()

        ' Lookup by idAluno below cannot miss, because DaIdentAlunos adds an empty IdentAluno for
        ' every id it does not find.
        Dim dicAlunos As Dictionary(Of Integer, DALIDENT.IdentAluno) = DaIdentAlunos(idsAlunos)

        Dim lstSituacoes = (New SituacaoMatriculaCollection()).Load.GetList


        For Each dr As DataRow In dtAlunos.Rows
            Dim idAluno = dr.Try("Fk_Aluno", 0)
            Dim identAluno = dicAlunos(idAluno)

            Dim situacaoTurma As Integer = dr.Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)

            Dim anoTurma = dr.Try(Turma.Columns.Fk_Ano, 0)
            Dim grupoOpcao = dr.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            Dim disciplina = dr.Try(MatrizCurricular.Columns.Fk_Disciplina, 0)

            ' A non-zero module situation for this student, discipline, option group, class year
            ' and period replaces the enrolment line's situation.
            Dim situacaoModulo = SituacaoModuloService.GetSitacao(idAluno, disciplina, grupoOpcao, anoTurma, periodo)

            If situacaoModulo <> 0 Then
                situacaoTurma = situacaoModulo
            End If

            ' The description is looked up among all loaded SituacaoMatricula rows by the chosen
            ' code.
            dt.Rows.Add(identAluno.NumeroProcesso, identAluno.Nome, dr.Try(Of String)("Designacao", "") & "##" & lstSituacoes.Find(Function(x) x.Pk_SituacaoMatricula = situacaoTurma).Descricao)
        Next

        dt.AcceptChanges()

        ' The finished table is replaced by one ordered on Nome.
        dt = dt.Sort("Nome").ToTable()

        Return dt


    End Function


    ''' <summary>
    ''' Maps each requested student id to its IdentAluno. Ids are queried in the groups that
    ''' UtilService.GetSplitList returns, one query per group, each ordered by name.
    ''' </summary>
    Public Shared Function DaIdentAlunos(idsAlunos As List(Of Integer)) As Dictionary(Of Integer, DALIDENT.IdentAluno)
        Dim dicRes = New Dictionary(Of Integer, DALIDENT.IdentAluno)

        For Each gr In UtilService.GetSplitList(idsAlunos)
            Dim alunosQuery = DALIDENT.DB.Select() _
                                .From(DALIDENT.IdentAluno.Schema) _
                                .Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(gr) _
                                .OrderAsc(DALIDENT.IdentAluno.Columns.Nome)

            Dim alunos = alunosQuery.ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)

            For Each aluno In alunos
                ' Entries are filled by assignment, so a repeated id keeps the last record loaded.
                dicRes(aluno.Pk_IdentAluno) = aluno
            Next
        Next

        ' Ids with no identity record get a blank IdentAluno, so callers can index the dictionary
        ' with any requested id.
        For Each id In idsAlunos.Where(Function(x) Not dicRes.ContainsKey(x))
            dicRes(id) = New DALIDENT.IdentAluno
        Next

        Return dicRes
    End Function

    ''' <summary>
    ''' Returns one table per exam room, or an empty list when no exam matches the epoch,
    ''' discipline, module and option group.
    ''' </summary>
    Public Function ImprimirMapa25(ByVal pkEpoca As Integer, ByVal nomeDisciplina As String, ByVal modulo As String, ByVal sala As String, anolectivo As Integer, ByVal periodo As Integer) As List(Of DataTable)

        Dim datas As New List(Of DataTable)

        Dim grupoOpcao = 0
        ' A suffix in the discipline name selects the option group and is removed from the name.
        ' For example, "X (Esp. 12)" becomes "X" with grupoOpcao 43. If several suffixes are
        ' present, the last check that matches wins.
        If nomeDisciplina.Contains(" (Geral 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Geral 10/11)", "")
            grupoOpcao = 21
        End If
        If nomeDisciplina.Contains(" (Esp. 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 10/11)", "")
            grupoOpcao = 24
        End If
        If nomeDisciplina.Contains(" (Esp. 12)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 12)", "")
            grupoOpcao = 43
        End If



        ' The discipline is loaded by its full name after trimming.
        Dim disciplina As New Disciplina(Disciplina.Columns.NomeExtenso, Trim(nomeDisciplina))


        ' The module text must equal IDsModulos exactly, and only the first matching exam is used.
        Dim exame = DB.Select().From(ExameRecuperacao.Schema) _
          .Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(pkEpoca) _
        .And(ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplina.Pk_Disciplina) _
        .And(ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo) _
        .And(ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupoOpcao) _
        .ExecuteAsCollection(Of ExameRecuperacaoCollection)().FirstOrDefault

        If exame Is Nothing OrElse exame.Pk_ExameRecuperacao = 0 Then Return datas

        Dim inscricoes = (New InscricaoExameCollection).Where(InscricaoExame.Columns.Fk_ExameRecuperacao, exame.Pk_ExameRecuperacao).Load()

        ' Registered students are distinct by id. Their order in dicAlunos follows DaIdentAlunos:
        ' name order within each group, then blank placeholders.
        Dim idsAlunos = inscricoes.Distinct(InscricaoExame.Columns.Fk_Aluno)
        Dim dicAlunos As Dictionary(Of Integer, DALIDENT.IdentAluno) = DaIdentAlunos(idsAlunos.ToList)

        Dim listSituacoes = (New SituacaoMatriculaCollection).Load.GetList
        Dim salasNoExame = (New SalaNoExameCollection).Where(SalaNoExame.Columns.Fk_ExameRecuperacao, exame.Pk_ExameRecuperacao).Load().GetList
        ' Only the rooms linked to this exam are loaded, matched by their keys.
        Dim salasParaExame = (New SalaParaExameCollection).Where(SalaParaExame.Columns.Pk_SalaParaExame, Comparison.In, salasNoExame.Distinct(SalaNoExame.Columns.Fk_SalaParaExame)).Load().GetList


        ' Each SalaNoExame link is treated as one room, filled in turn from the remaining
        ' students.
        For Each salaNumExame In salasNoExame


            Dim dt As New DataTable
            dt.Columns.Add("Numero", GetType(Integer))
            dt.Columns.Add("Nome", GetType(String))
            dt.Columns.Add("Turma", GetType(String))
            dt.Columns.Add("Sala", GetType(String))
            dt.AcceptChanges()


            Dim salaNoExame = salasParaExame.Find(Function(x) x.Pk_SalaParaExame = salaNumExame.Fk_SalaParaExame)

            ' Up to Lutacao students are taken in the dictionary's enumeration order. For example,
            ' 30 students and two rooms of 20 give 20 to the first room and 10 to the second, and
            ' a third room gets none.
            Dim alunos = dicAlunos.Take(salaNumExame.Lutacao).ToList
            Dim ids = alunos.Select(Function(a) a.Key)

            ' Removing the assigned students makes the next room start with the next unassigned
            ' student.
            For Each a In ids
                dicAlunos.Remove(a)
            Next
            ' A room left with no students is skipped: its IN list below would be empty.
            If alunos.Count = 0 Then Continue For

            ' This uses the same enrolment query as ImprimirMapa24, limited to the chosen
            ' discipline and to this room's students.
            Dim queryAlunos As SqlQuery = DB.Select(String.Concat("DISTINCT ", Matricula.Columns.Fk_Aluno, " Fk_Aluno"), LinhaMatricula.Columns.Fk_SituacaoMatricula,
                                                          String.Concat(Turma.Columns.Designacao, " Designacao"), Turma.Columns.Fk_Ano) _
            .From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
            .Where(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
            .And(LinhaMatricula.Columns.Fk_SituacaoMatricula).NotIn(2, 3, 5) _
            .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(disciplina.Pk_Disciplina) _
            .And(Matricula.Columns.Fk_Aluno).In(ids)

            Dim dtAlunos As DataTable = queryAlunos.ExecuteDataSet().Tables(0)

            For Each al In alunos

                ' All enrolment rows for the student are found, but only the first is used.
                Dim linha = dtAlunos.Select("Fk_Aluno = " & al.Key)

                ' A student with no enrolment row for this year and discipline keeps the
                ' placeholder "--##--" as Turma.
                Dim designacaoSituacao As String = "--##--"
                Dim situacaoTurma As Integer = 0
                If linha.Count > 0 Then
                    Dim anoTurma = linha.First.Try(Turma.Columns.Fk_Ano, 0)

                    ' The module situation has priority. Only when it is 0 does the enrolment
                    ' line's situation supply the code. Either way, Turma is the designation, "##"
                    ' and that code's description.
                    situacaoTurma = SituacaoModuloService.GetSitacao(al.Key, disciplina.Pk_Disciplina, grupoOpcao, anoTurma, periodo)

                    If situacaoTurma = 0 Then
                        situacaoTurma = linha(0).Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                        designacaoSituacao = linha(0).Try(Of String)("Designacao", "") & "##" & listSituacoes.Find(Function(x) x.Pk_SituacaoMatricula = situacaoTurma).Descricao
                    Else
                        designacaoSituacao = linha(0).Try(Of String)("Designacao", "") & "##" & listSituacoes.Find(Function(x) x.Pk_SituacaoMatricula = situacaoTurma).Descricao
                    End If

                End If


                ' The room record matched from salasParaExame fills the Sala column.
                dt.Rows.Add(al.Value.NumeroProcesso, al.Value.Nome, designacaoSituacao, salaNoExame)

            Next

            dt.AcceptChanges()

            ' Empty tables are not returned.
            If dt.Rows.Count <> 0 Then
                datas.Add(dt)
            End If
        Next

        Return datas

    End Function


End Class
End Namespace
