' Builds two report tables as DataTables from SubSonic queries. ImprimirMapa34 finds one recovery
' exam by epoch, subject, module and option group, then lists the students admitted to its oral
' exam with their class and situation and the exam's oral room. ImprimirMapa008 lists the subjects
' and classes of a single enrollment whose lines are in situation 6 or 7. Each method creates its
' columns first and returns the table even when no rows are found; the two methods share no state.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Text
Imports InovarRecorrenteDAL.DALIDENT
Imports DB = InovarRecorrenteDAL.DAL.DB
Imports InovarMais.Core
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections

Namespace Services
Partial Public Class ImpressoesServicesNew


    ''' <summary>
    ''' Mapa 34
    ''' </summary>
    ''' <param name="pkEpoca"></param>
    ''' <param name="nomeDisciplina"></param>
    ''' <param name="sala"></param>
    ''' <param name="anolectivo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ImprimirMapa34(pkEpoca As Int32, ByVal nomeDisciplina As String, ByVal modulo As String, ByVal sala As String, ByVal anolectivo As Integer, ByVal periodo As Integer) As DataTable
        ' All four columns are strings. The early returns below hand back this empty table, so
        ' callers still get the columns when nothing matches.
        Dim tabela As New DataTable
        tabela.Columns.Add("Numero", GetType(System.String))
        tabela.Columns.Add("Nome", GetType(System.String))
        tabela.Columns.Add("Turma", GetType(System.String))
        tabela.Columns.Add("Sala", GetType(System.String))
        tabela.AcceptChanges()

        'obter PK da disciplina
        Dim fk_Grupoopcao As Integer = 0
        ' A suffix in the subject name selects fk_Grupoopcao and is stripped so the rest matches
        ' NomeExtenso. Example: "Matemática (Esp. 12)" becomes "Matemática" with group 43. The
        ' checks run in order, so the last matching suffix wins. With no suffix the group stays 0,
        ' and the exam query then only matches exams whose group is 0.
        If nomeDisciplina.Contains(" (Geral 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Geral 10/11)", "")
            fk_Grupoopcao = 21
        End If

        If nomeDisciplina.Contains(" (Esp. 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 10/11)", "")
            fk_Grupoopcao = 24
        End If
        If nomeDisciplina.Contains(" (Esp. 12)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 12)", "")
            fk_Grupoopcao = 43
        End If

        ' The name is trimmed before lookup. The Pk_Disciplina of this record filters both the
        ' exam query and the class query.
        Dim disciplinaSel As New Disciplina(Disciplina.Columns.NomeExtenso, Trim(nomeDisciplina))

        ' Only the first exam that passes all five filters and has SujeitoExameOral non-zero is
        ' used. The modulo text is compared as-is with IDsModulos.
        Dim exame = DB.Select.From(ExameRecuperacao.Schema) _
                              .Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(pkEpoca) _
                          .And(ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaSel.Pk_Disciplina) _
                          .And(ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo) _
                          .And(ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(fk_Grupoopcao) _
                          .And(ExameRecuperacao.Columns.SujeitoExameOral).IsNotEqualTo(0) _
                          .ExecuteAsCollection(Of ExameRecuperacaoCollection)().FirstOrDefault
        If exame Is Nothing Then Return tabela
        ' A key of 0 is treated the same as no exam and also yields the empty table.
        If exame.Pk_ExameRecuperacao = 0 Then Return tabela

        Dim inscritosExameOral As InscricaoExameCollection
        ' Takes the registrations for the exam that are flagged AdmitidoExameOral non-zero.
        inscritosExameOral = DB.Select.From(InscricaoExame.Schema) _
                            .Where(InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exame.Pk_ExameRecuperacao) _
                          .And(InscricaoExame.Columns.AdmitidoExameOral).IsNotEqualTo(0) _
                          .ExecuteAsCollection(Of InscricaoExameCollection)()
        ' The result is reduced by Fk_Aluno, and that set is used both to load identities and as
        ' the In filter of the class query. An empty set ends the report early.
        Dim inscritosExameOralDistinct = inscritosExameOral.Distinct(InscricaoExame.Columns.Fk_Aluno)
        If inscritosExameOralDistinct.Count = 0 Then Return tabela

        ' Each pair's Key is the student id matched against dtTurma. Its Value supplies
        ' NumeroProcesso and Nome. Output rows follow this list's order.
        Dim listProcessos = DaIdentAlunos(inscritosExameOralDistinct.ToList)

        ' lista de situacoes de matricula
        Dim situacoesMatricula = (New SituacaoMatriculaCollection).Load.GetList()

        'turma
        Dim QueryTurma As SubSonic.SqlQuery
        ' The aliases Fk_Aluno and Designacao let the DataTable.Select filter and the Try lookups
        ' below find these columns. Lines in situations 2, 3 and 5 are excluded, and the rows are
        ' limited to the school year, the subject and the admitted students.
        QueryTurma = DB.Select(Matricula.Columns.Fk_Aluno & " Fk_Aluno", LinhaMatricula.Columns.Fk_SituacaoMatricula, Turma.Columns.Designacao & " Designacao", Turma.Columns.Fk_Ano).From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
            .Where(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
            .And(LinhaMatricula.Columns.Fk_SituacaoMatricula).NotIn(2, 3, 5) _
            .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(disciplinaSel.Pk_Disciplina) _
            .And(Matricula.Columns.Fk_Aluno).In(inscritosExameOralDistinct)

        Dim dtTurma As DataTable = QueryTurma.ExecuteDataSet().Tables(0)

        For Each par In listProcessos
            ' The filter text is built from the key. If a student has several lines, only the
            ' first returned row is used.
            Dim turmas() = dtTurma.Select("Fk_Aluno = " & par.Key)
            ' The Turma cell holds "class##situation". "--##--" marks a student with no matching
            ' class row.
            Dim descTurma = "--##--"
            If turmas.Count > 0 Then
                Dim anoturma As Integer = turmas(0).Try(Turma.Columns.Fk_Ano, 0)

                ' The situation comes from the module service for this student, subject, group,
                ' the class's year and the period. A result of 0 falls back to the situation
                ' stored on the enrollment line.
                Dim situacao As Integer = SituacaoModuloService.GetSitacao(par.Key, disciplinaSel.Pk_Disciplina, fk_Grupoopcao, anoturma, periodo)

                If situacao = 0 Then
                    Dim matSit = turmas(0).Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                    descTurma = DataRows.Try(Of String)(turmas(0), Turma.Columns.Designacao, "") & "##" & situacoesMatricula.Find(Function(x) x.Pk_SituacaoMatricula = matSit).Descricao
                Else
                    descTurma = DataRows.Try(Of String)(turmas(0), Turma.Columns.Designacao, "") & "##" & situacoesMatricula.Find(Function(x) x.Pk_SituacaoMatricula = situacao).Descricao
                End If

            End If

            ' Every identified student gets a row, including those without a class. The room comes
            ' from the exam record.
            tabela.Rows.Add(par.Value.NumeroProcesso, par.Value.Nome, descTurma, exame.SalaExOral)
        Next

        tabela.AcceptChanges()

        Return tabela
    End Function

    ''' <summary>
    ''' 008 006
    ''' </summary>
    ''' <param name="idMatricula"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ImprimirMapa008(ByVal idMatricula As Int32) As DataTable
        ' The result has one row per enrollment line, with the subject name and the class label.
        Dim tabela As New DataTable
        tabela.Columns.Add("Disciplinas", GetType(System.String))
        tabela.Columns.Add("Turma", GetType(System.String))
        tabela.AcceptChanges()

        'dados disciplinas aluno
        Dim dadosMatricula As DataSet = DB.Select(Turma.Fk_AnoColumn.QualifiedName, Turma.DesignacaoColumn.QualifiedName, Disciplina.NomeExtensoColumn.QualifiedName) _
                                .From(Matricula.Schema) _
                                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                .Where(Matricula.Columns.Pk_Matricula).IsEqualTo(idMatricula) _
                                .And(LinhaMatricula.Columns.Fk_SituacaoMatricula).In(6, 7) _
                                .ExecuteDataSet

        ' The rows come only from lines of this enrollment in situations 6 or 7. The columns are
        ' read back using the names in Columns.
        For Each drDisc As DataRow In dadosMatricula.Tables(0).Rows
            Dim fkAno As Integer = drDisc(Turma.Columns.Fk_Ano)
            Dim designacaoTurma As String = drDisc(Turma.Columns.Designacao)
            Dim nomeDisciplina As String = drDisc(Disciplina.Columns.NomeExtenso)
            Dim anoTurma As String = ""
            ' The year prefix is set only for the three levels handled here. Example:
            ' Nivel_ID_Mais_11 with designation "B" gives "11º B". Any other year leaves the label
            ' as the bare designation.
            Select Case fkAno
                Case Nivel_IdadeEnum.Nivel_ID_Mais_10 : anoTurma = "10º "
                Case Nivel_IdadeEnum.Nivel_ID_Mais_11 : anoTurma = "11º "
                Case Nivel_IdadeEnum.Nivel_ID_Mais_12 : anoTurma = "12º "
            End Select

            tabela.Rows.Add(nomeDisciplina, anoTurma & designacaoTurma)

        Next

        Return tabela
    End Function
End Class
End Namespace
