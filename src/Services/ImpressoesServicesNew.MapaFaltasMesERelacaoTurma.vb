' Builds DataTables and lists for class (turma) reports. ImprimirMapa069 counts unexcused absences
' per student for each listed day of a month, running one raw SQL query per student per non-zero
' day. The two discipline-list methods read the same join of curricular offer, shift offer,
' enrolment line, matrix and discipline, so only disciplines with at least one enrolment line in
' the class appear. They differ in the DTO they build and in whether the result is ordered.
' ImprimirRelacaodeTurma2 takes a DTODisciplinasDaTurma list and writes one roster row per
' student, with a situation abbreviation per discipline.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports SubSonic

Namespace Services
    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns one row per student of the class: name, one count per entry of ListaDias, days
        ''' without unexcused absences, class order number and process number. Values are placed by
        ''' position, so the last three land in their named columns only when ListaDias has exactly
        ''' 23 entries.
        ''' </summary>
        Public Function ImprimirMapa069(IDTurma As Integer, IDMes As Integer, ListaDias As List(Of String), Ano As Integer) As DataTable
            Dim retorno = New DataTable()
            Dim sql As String = ""

            retorno.Columns.Add("Nome", GetType(String))

            For i = 1 To 23
                retorno.Columns.Add("FI_" & i, GetType(Integer))
            Next

            retorno.Columns.Add("NumDiasSemFaltas", GetType(Integer))
            retorno.Columns.Add("NumMatricula", GetType(Integer))
            retorno.Columns.Add("NumProcesso", GetType(Integer))

            ' Commits the empty schema so later rows start from a clean change state.
            retorno.AcceptChanges()

            Dim ts = New TurmaService
            ' Sorting by NomeAluno here fixes the row order of the returned table, which is never
            ' re-sorted.
            Dim AlunosTurma = ts.DaListaAlunosTurma(IDTurma).OrderBy(Function(x) x.NomeAluno).ToList()

            ' Reset per student at the top of the loop, so the count never carries over between
            ' students.
            Dim numDiasSemFaltas = 0

            For Each Aluno In AlunosTurma
                Dim Dados As New List(Of String)

                Dados.Add(Aluno.NomeAluno)
                numDiasSemFaltas = 0

                'Conta quantas faltas Injustificadas Em conjunto o aluno teve
                For i = 0 To ListaDias.Count - 1
                    Dim numFaltasInjustificadas As Integer = 0

                    ' A "0" entry is treated as a non-day. It still adds a 0 to its FI column but
                    ' never counts as a day without absences.
                    If ListaDias(i) <> "0" Then
                        ' Pads day and month to two digits to match SQL Server style 105
                        ' (dd-mm-yyyy). For example, day "5" and IDMes 3 give "05-03-" followed by
                        ' Ano.
                        Dim dia As String = IIf(CInt(ListaDias(i)) < 10, "0", "") & ListaDias(i) & "-" & IIf(IDMes < 10, "0", "") & IDMes & "-" & Ano

                        ' Counts absence-type rows grouped by absence type, so each result row
                        ' holds a total for one type on that day.
                        sql = "SELECT CASE WHEN COUNT(" + TempoTipoFaltum.Columns.Pk_TempoTipoFalta + ") IS NULL THEN 0 ELSE COUNT(" + TempoTipoFaltum.Columns.Pk_TempoTipoFalta + ")" +
                              " END AS Total, " + TempoTipoFaltum.Columns.Fk_TipoFalta + " AS TipoFalta "

                        sql += "FROM " + Tables.LinhaMatriculaFaltum + " INNER JOIN " + Tables.LinhaMatricula + " ON " + Tables.LinhaMatriculaFaltum + "." + LinhaMatriculaFaltum.Columns.Fk_LinhaMatricula +
                               " = " + Tables.LinhaMatricula + "." + LinhaMatricula.Columns.Pk_LinhaMatricula + " INNER JOIN " + Tables.TempoTipoFaltum +
                               " ON " + Tables.LinhaMatriculaFaltum + "." + LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta + " = " + Tables.TempoTipoFaltum + "." + TempoTipoFaltum.Columns.Fk_LinhaMatriculaFalta + " "

                        ' Restricts the count to this student's enrolment (IDMatricula) and to the
                        ' one day being examined.
                        sql += "WHERE (" + Tables.LinhaMatricula + "." + LinhaMatricula.Columns.Fk_Matricula + " = " & Aluno.IDMatricula & ") AND (" + Tables.LinhaMatriculaFaltum + "." + LinhaMatriculaFaltum.Columns.DataFalta +
                               " = CONVERT(DATETIME, '" + dia + "', 105)) "

                        sql += "GROUP BY " & TempoTipoFaltum.Columns.Fk_TipoFalta & ""

                        ' A query is issued for every student and non-zero day, so round trips
                        ' grow as students × listed days.
                        Dim Querys = New UtilService
                        Dim ds = Querys.GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, sql)

                        For Each dr As DataRow In ds.Tables(0).Rows
                            ' Only unexcused absences are summed; other absence types returned by
                            ' the query are ignored.
                            If CInt(dr("TipoFalta")) = OpcoesTipoFaltaEnum.Faltas_Injustificadas Then
                                numFaltasInjustificadas += CInt(dr("Total"))
                            End If
                        Next
                        ' A day counts as "without absences" when it has no unexcused absences,
                        ' even if other absence types exist that day.
                        If numFaltasInjustificadas = 0 Then
                            numDiasSemFaltas += 1
                        End If
                    End If

                    ' Dados is a list of strings, so the counts are stored as text. The Integer
                    ' columns convert them back when Rows.Add runs.
                    Dados.Add(numFaltasInjustificadas)
                Next

                Dados.Add(numDiasSemFaltas)
                ' NumOrdem fills the NumMatricula column, because columns are matched by position.
                Dados.Add(Aluno.NumOrdem)
                Dados.Add(Aluno.Processo)
                retorno.Rows.Add(Dados.ToArray)
                retorno.AcceptChanges()
            Next

            Return retorno
        End Function

        ''' <summary>
        ''' Lists each curricular offer of the class that has enrolment lines, ordered by matrix
        ''' key. The display name is the acronym, or the full name when the acronym is empty or
        ''' usaNomeExtenso is True.
        ''' </summary>
        Public Function DaListaDisciplinasEmUsoTurma(idTurma As Integer, Optional usaNomeExtenso As Boolean = False) As List(Of DTODisciplinasDaTurma)

            Dim retorno As New List(Of DTODisciplinasDaTurma)
            Dim dtDisciplina As DataTable

            ' DISTINCT removes the duplicates produced by the join with LinhaMatricula, which
            ' yields one row per enrolment line. Including the offer key keeps one row per offer.
            dtDisciplina = DB.Select("DISTINCT " & OfertaCurricular.Columns.Pk_OfertaCurricular, Disciplina.Columns.Pk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, Disciplina.Columns.Sigla, Disciplina.Columns.NomeExtenso, MatrizCurricular.Columns.Ordem, MatrizCurricular.Columns.Pk_MatrizCurricular, MatrizCurricular.Columns.Fk_ComponenteFormacao).From(OfertaCurricular.Schema).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).
                                InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).
                                InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
                                InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).
                                Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).
                                OrderAsc(MatrizCurricular.Columns.Pk_MatrizCurricular).ExecuteDataSet.Tables(0)


            Dim IDGrupoOpcaoDisciplinar As Integer
            Dim idComponeteCurricular As Integer
            Dim IDMatrizCurricular As Integer
            Dim IDOfertaCurricular As Integer
            Dim IDDisciplina As Integer
            Dim nomeDisciplina As String
            Dim nomeExtenso As String
            Dim ordem As Integer

            For Each dr As DataRow In dtDisciplina.Rows
                IDOfertaCurricular = dr(OfertaCurricular.Columns.Pk_OfertaCurricular)
                IDDisciplina = dr(Disciplina.Columns.Pk_Disciplina)
                ' DataRows.Try supplies 0 or "" when a column cannot be read, so optional matrix
                ' fields such as the option group do not stop the loop.
                IDGrupoOpcaoDisciplinar = DataRows.Try(Of Integer)(dr, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
                nomeDisciplina = DataRows.Try(Of String)(dr, Disciplina.Columns.Sigla, "")
                ' Unlike the Try reads, this read has no default value, so it relies on every
                ' discipline having a full name.
                nomeExtenso = dr(Disciplina.Columns.NomeExtenso)
                ordem = DataRows.Try(dr, MatrizCurricular.Columns.Ordem, 0)
                IDMatrizCurricular = DataRows.Try(dr, MatrizCurricular.Columns.Pk_MatrizCurricular, 0)
                idComponeteCurricular = DataRows.Try(dr, MatrizCurricular.Columns.Fk_ComponenteFormacao, 0)

                ' An empty acronym falls back to the full name. The usaNomeExtenso flag below then
                ' overrides both cases.
                If nomeDisciplina = "" Then
                    nomeDisciplina = nomeExtenso
                End If


                If usaNomeExtenso Then
                    nomeDisciplina = nomeExtenso
                End If
                retorno.Add(New DTODisciplinasDaTurma(IDOfertaCurricular, IDDisciplina, IDGrupoOpcaoDisciplinar, nomeDisciplina, 0, 0, 0, IDMatrizCurricular, ordem, "", idComponeteCurricular))

            Next

            Return retorno

        End Function

        ''' <summary>
        ''' Like DaListaDisciplinasEmUsoTurma, but the offer key is not selected, so offers sharing
        ''' the same discipline and matrix data collapse into one entry. There is no ORDER BY, so
        ''' the order is whatever the database returns.
        ''' </summary>
        Public Function DaListaDisciplinasEmUsoCurso(idTurma As Integer, Optional usaNomeExterno As Boolean = False) As List(Of DTODisciplinaParaImpressao)

            Dim retorno As New List(Of DTODisciplinaParaImpressao)
            Dim dtDisciplina As DataTable

            dtDisciplina = DB.Select("DISTINCT " & Disciplina.Columns.Pk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, Disciplina.Columns.Sigla, Disciplina.Columns.NomeExtenso, MatrizCurricular.Columns.Ordem, MatrizCurricular.Columns.Pk_MatrizCurricular, MatrizCurricular.Columns.Fk_ComponenteFormacao).From(OfertaCurricular.Schema).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).
                                InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).
                                InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
                                InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).
                                Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).
                                ExecuteDataSet.Tables(0)

            Dim idComponenteCurricular As Integer
            Dim IDGrupoOpcaoDisciplinar As Integer
            Dim IDMatrizCurricular As Integer
            Dim IDDisciplina As Integer
            Dim nomeDisciplina As String
            Dim nomeExtenso As String
            Dim ordem As Integer

            For Each dr As DataRow In dtDisciplina.Rows
                IDDisciplina = dr(Disciplina.Columns.Pk_Disciplina)
                IDGrupoOpcaoDisciplinar = DataRows.Try(Of Integer)(dr, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
                nomeDisciplina = DataRows.Try(Of String)(dr, Disciplina.Columns.Sigla, "")
                nomeExtenso = dr(Disciplina.Columns.NomeExtenso)
                ordem = DataRows.Try(dr, MatrizCurricular.Columns.Ordem, 0)
                IDMatrizCurricular = DataRows.Try(dr, MatrizCurricular.Columns.Pk_MatrizCurricular, 0)
                idComponenteCurricular = DataRows.Try(dr, MatrizCurricular.Columns.Fk_ComponenteFormacao, 0)

                If nomeDisciplina = "" Then
                    nomeDisciplina = nomeExtenso
                End If
                If usaNomeExterno Then
                    nomeDisciplina = nomeExtenso
                End If
                ' The first argument is a composite key of discipline and option group. For
                ' example, discipline 12 with no group (0) gives "12#0".
                retorno.Add(New DTODisciplinaParaImpressao(IDDisciplina & "#" & IDGrupoOpcaoDisciplinar, IDDisciplina, IDGrupoOpcaoDisciplinar, idComponenteCurricular, IDMatrizCurricular, nomeDisciplina, ordem))
            Next

            Return retorno

        End Function


        ''' <summary>
        ''' Builds the class roster. Each row holds the order number, name, age, and one situation
        ''' abbreviation per discipline in listaDisciplinas, filling Disc1 onward by position. It
        ''' ends with term book, term sheet, process number and full name.
        ''' </summary>
        Public Function ImprimirRelacaodeTurma2(listaDisciplinas As List(Of DTODisciplinasDaTurma), idTurma As Integer, OrdemNumeroProcesso As Boolean, OrdemAlfabetica As Boolean, nomeReduzido As Boolean, periodo As Integer) As DataTable

            Dim dtMatriculas As DataTable
            Dim listaAlunos As List(Of DALIDENT.IdentAluno)
            Dim listaIdsAlunos As List(Of Integer)
            Dim listaIdsMatriculas As List(Of Integer)
            Dim listaMatriculas As List(Of Matricula)
            Dim listSituacoes As List(Of SituacaoMatricula)
            Dim mt As New MatriculaService
            Dim us As New UtilService
            Dim retorno = New DataTable()

            retorno.Columns.Add("NumOrdem", GetType(Integer))
            retorno.Columns.Add("Nome", GetType(String))
            retorno.Columns.Add("Idade", GetType(Integer))
            retorno.Columns.Add("Disc1", GetType(String))
            retorno.Columns.Add("Disc2", GetType(String))
            retorno.Columns.Add("Disc3", GetType(String))
            retorno.Columns.Add("Disc4", GetType(String))
            retorno.Columns.Add("Disc5", GetType(String))
            retorno.Columns.Add("Disc6", GetType(String))
            retorno.Columns.Add("Disc7", GetType(String))
            retorno.Columns.Add("Disc8", GetType(String))
            retorno.Columns.Add("Disc9", GetType(String))
            retorno.Columns.Add("Disc10", GetType(String))
            retorno.Columns.Add("Disc11", GetType(String))
            retorno.Columns.Add("Disc12", GetType(String))
            retorno.Columns.Add("Disc13", GetType(String))
            retorno.Columns.Add("Disc14", GetType(String))
            retorno.Columns.Add("LivroTermo", GetType(Integer))
            retorno.Columns.Add("FolhaTermo", GetType(Integer))
            retorno.Columns.Add("NumProcesso", GetType(Integer))
            retorno.Columns.Add("NomeCompleto", GetType(String))

            retorno.AcceptChanges()

            Dim pk_SitMat_Movimentada As Integer

            'Carrega as linhas para mapear as disciplinas as matrículas
            dtMatriculas = DB.Select(OfertaCurricular.Columns.Pk_OfertaCurricular, LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.Fk_SituacaoMatricula, Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma).From(OfertaCurricular.Schema).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).
                                InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).
                                InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).
                                Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).
                                ExecuteDataSet.Tables(0)

            ' The class record supplies the school year (Fk_Ano) passed to the module situation
            ' lookup.
            Dim t = New Turma(idTurma)

            ' Rows are built in the order of these distinct student ids, and are only put in their
            ' final order by the sort at the end.
            listaIdsAlunos = DataTables.Distinct(dtMatriculas, Matricula.Columns.Fk_Aluno)

            listaIdsMatriculas = DataTables.Distinct(dtMatriculas, Matricula.Columns.Pk_Matricula)

            'Busca os alunos
            listaAlunos = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).[In](listaIdsAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)().GetList()

            'Busca as Matrículas
            listaMatriculas = DB.Select().From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).[In](listaIdsMatriculas).ExecuteAsCollection(Of MatriculaCollection)().GetList()

            'Lista as situacoes
            listSituacoes = (New SituacaoMatriculaCollection().Load).GetList()

            Dim Aluno As DALIDENT.IdentAluno
            Dim CabdeLista As List(Of String)
            Dim matriculaAluno As Matricula 'Matricula do Aluno

            For Each idAluno In listaIdsAlunos
                Aluno = listaAlunos.Find(Function(x) x.Pk_IdentAluno = idAluno)
                ' Uses the first loaded enrolment whose Fk_Aluno matches the student.
                matriculaAluno = listaMatriculas.Find(Function(y) y.Fk_Aluno = idAluno)

                CabdeLista = New List(Of String)
                CabdeLista.Add(matriculaAluno.NumeroOrdemTurma)
                If nomeReduzido = True Then
                    ' When nomeReduzido is set, Nome holds the reduced name, while NomeCompleto at
                    ' the end always gets the full name.
                    CabdeLista.Add(us.DaNomeReduzido(Aluno.Nome))
                Else
                    CabdeLista.Add(Aluno.Nome)
                End If
                ' Age is computed at the current date, not at any date tied to periodo.
                CabdeLista.Add(us.CalculaIdade(Aluno.Nascimento, DateAndTime.Now.Date))

                'Carrega as linhas para enturmar as disciplinas as matrículas
                For Each disc In listaDisciplinas
                    Dim sitAtual As Integer

                    'Verifica se na linha matrícula exixte uma situacao cadastrada para a disciplina e o aluno
                    Dim DR = dtMatriculas.Select(OfertaCurricular.Columns.Pk_OfertaCurricular & " = " & disc.PK_OfertaCurricular & " AND " & Matricula.Columns.Pk_Matricula & " = " & matriculaAluno.Pk_Matricula)

                    If DR.Length = 0 Then
                        CabdeLista.Add("-")
                    Else
                        'Descobrindo qual a situação atual da diciplina.
                        pk_SitMat_Movimentada = CInt(DR(0)(LinhaMatricula.Columns.Fk_SituacaoMatricula))

                        sitAtual = SituacaoModuloService.GetSitacao(idAluno, disc.FK_Disciplina, disc.FK_GrupoOpcaoDisciplinar, t.Fk_Ano, periodo)

                        'Se tem situações movimentada e também situação de encerramento, Verifica qual a situação de encerramento será mostrada.
                        If Not pk_SitMat_Movimentada.IsIn({6, 7}) OrElse sitAtual = 0 Then
                            sitAtual = pk_SitMat_Movimentada
                        End If

                        ' The abbreviation comes from the preloaded situation list, looked up by
                        ' the situation key chosen above.
                        CabdeLista.Add(listSituacoes.Find(Function(linha) linha.Pk_SituacaoMatricula = sitAtual).Abreviatura)

                    End If
                Next

                ' These two values fill LivroTermo and FolhaTermo with 0 when all 14 discipline
                ' columns were used, since Rows.Add assigns values by position.
                CabdeLista.Add("0")
                CabdeLista.Add("0")
                CabdeLista.Add(Aluno.NumeroProcesso)
                CabdeLista.Add(Aluno.Nome)
                ' Rows.Add converts the string values to each column's type, so NumOrdem and Idade
                ' become integers here.
                retorno.Rows.Add(CabdeLista.ToArray)

            Next

            retorno.AcceptChanges()

            ' Sorting by Nome uses the reduced name when nomeReduzido is set. Otherwise
            ' OrdemNumeroProcesso sorts by process number, and any other choice by class order number.
            If OrdemAlfabetica = True Then
                ' Sorting happens on the finished table. ToTable returns a new table in the sorted
                ' order, which is what callers receive.
                Dim Filtrado = DataTables.Sort(retorno, "Nome", True).ToTable
                Return Filtrado
            Else
                Dim Filtrado = DataTables.Sort(retorno, If(OrdemNumeroProcesso, "NumProcesso", "NumOrdem"), True).ToTable
                Return Filtrado
            End If

        End Function


    End Class

End Namespace
