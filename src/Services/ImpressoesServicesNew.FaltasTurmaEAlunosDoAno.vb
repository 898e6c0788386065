' Builds two printable report tables from school enrolment data. The first counts each student's
' absences per discipline in one class within a date range. It runs one SQL query for the class's
' absence rows, loads the roster's enrolments and student identities, groups the counts into
' per-student DTOs, then flattens them into a DataTable with four columns per discipline. The
' second lists every student placed in a class in a given school year, with age and a year label.
' Both return DataTables whose column names and order are what the report binds to.
Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports System.Data
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections

Namespace Services
    Partial Public Class ImpressoesServicesNew


        ''' <summary>
        ''' The order of lDisciplinas fixes the numbering of the per-discipline output columns, so
        ''' callers must pass disciplines in the order the report displays them.
        ''' </summary>
        Public Function DaListaFaltasAlunoTurma(ByVal lDisciplinas As List(Of DTODisciplinasDaTurma), ByVal idTurma As Integer, ByVal inicio As Date, ByVal fim As Date) As DataTable

            '* Tabela de alunos
            '* Tabela de faltas do aluno

            Dim utlSvc As New UtilService


            ' Holds one DTO for each roster enrolment that has a matching enrolment record; the
            ' table is built from it afterwards.
            Dim lFaltasAluno As New List(Of DTOFaltasAluno)

            '----------------------------------------------------------------
            '* Tabela de faltas do aluno
            Dim strLinhaMatriculaFaltas As String = DB.Select(LinhaMatricula.Columns.Fk_Matricula, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, LinhaMatriculaFaltum.Columns.DataFalta, TempoTipoFaltum.Columns.Fk_TipoFalta).From(Turma.Schema) _
                                                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                                .LeftOuterJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                                                .LeftOuterJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement()

            ' The clause is appended as raw text after the built statement. AND binds tighter than
            ' OR, so the inclusive date bounds apply only to real absences. The IS NULL branch
            ' keeps enrolment lines that have no absence at all, so each taught discipline still
            ' returns at least one row. Dates are sent as short date strings and converted with
            ' SQL Server style 105.
            strLinhaMatriculaFaltas &= " WHERE " & Turma.Columns.Pk_Turma & " = " & idTurma & " AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToShortDateString & "', 105) AND " & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToShortDateString & "', 105)  OR " & LinhaMatriculaFaltum.Columns.DataFalta & " IS NULL)"

            ' Only the first table of the returned DataSet is used.
            Dim dtFaltas = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, strLinhaMatriculaFaltas).Tables(0)
            dtFaltas.UnNullify()

            ' Enrolments come from the class roster, so a student whose absences all fall outside the
            ' range still gets a row.
            Dim lIDsMatricula = (New TurmaService).DaListaAlunosTurma(idTurma).Select(Function(a) a.IDMatricula).ToList
            ' Only enrolments listed on the class roster are loaded, whatever the absence query
            ' returned.
            Dim lMatriculas = DB.Select().From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).In(lIDsMatricula).ExecuteAsCollection(Of MatriculaCollection)().GetList


            '* Tabela de alunos
            Dim distAlunos = lMatriculas.Distinct(Matricula.Columns.Fk_Aluno)
            ' Students are fetched once, sorted by name; this order later decides the row order of
            ' the output table.
            Dim lAlunosRes = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(distAlunos).OrderAsc(DALIDENT.IdentAluno.Columns.Nome).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)().GetList

            For Each f In lIDsMatricula

                Dim matriculaAtual = lMatriculas.Find(Function(m) m.Pk_Matricula = f)

                ' A roster enrolment id with no enrolment record produces no DTO.
                If matriculaAtual Is Nothing Then
                    ' Proximo Aluno
                Else

                    Dim aluno = lAlunosRes.Find(Function(a) a.Pk_IdentAluno = matriculaAtual.Fk_Aluno)

                    Dim lFataAlunoDisciplina As New List(Of DTOFaltaAlunoDisciplina)

                    For Each d In lDisciplinas

                        Dim nfaltasInj, nfaltasJust, nfaltasMat, nfaltasDisc As Integer

                        ' Filters the in-memory rows by discipline, option group and enrolment,
                        ' the same key used when filling the output cells.
                        Dim linhas = dtFaltas.Select(MatrizCurricular.Columns.Fk_Disciplina & " = " & d.FK_Disciplina & " AND " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & d.FK_GrupoOpcaoDisciplinar & " AND " & LinhaMatricula.Columns.Fk_Matricula & " = " & matriculaAtual.Pk_Matricula)

                        ' With no row, the enrolment has no curriculum line for this discipline,
                        ' so no DTO entry is added and the output shows dashes. A taught
                        ' discipline with no absences still has its null-date row and gets an
                        ' entry with zero counts.
                        If linhas.Length = 0 Then
                            Continue For ' Esta disciplina nao está lecionada
                        End If

                        ' Each row is one absence-type record. For example, rows typed
                        ' Justificadas, Justificadas and Material give just=2, mat=1 and zero for
                        ' the other two types.
                        nfaltasJust = linhas.Where(Function(l) CInt(l.Item(TempoTipoFaltum.Columns.Fk_TipoFalta)) = OpcoesTipoFaltaEnum.Faltas_Justificadas).Count
                        nfaltasDisc = linhas.Where(Function(l) CInt(l.Item(TempoTipoFaltum.Columns.Fk_TipoFalta)) = OpcoesTipoFaltaEnum.Disciplinar).Count
                        nfaltasInj = linhas.Where(Function(l) CInt(l.Item(TempoTipoFaltum.Columns.Fk_TipoFalta)) = OpcoesTipoFaltaEnum.Faltas_Injustificadas).Count
                        nfaltasMat = linhas.Where(Function(l) CInt(l.Item(TempoTipoFaltum.Columns.Fk_TipoFalta)) = OpcoesTipoFaltaEnum.Material).Count

                        ' The constructor takes injustificadas, material, justificadas,
                        ' disciplinar, which is not the order the counts were computed in.
                        lFataAlunoDisciplina.Add(New DTOFaltaAlunoDisciplina(d.FK_Disciplina, d.FK_GrupoOpcaoDisciplinar, nfaltasInj, nfaltasMat, nfaltasJust, nfaltasDisc))

                    Next

                    ' The student key stored here is what the table-building loop uses to find
                    ' this DTO.
                    lFaltasAluno.Add(New DTOFaltasAluno(aluno.Nome, lFataAlunoDisciplina, aluno.NumeroProcesso, matriculaAtual.NumeroOrdemTurma, aluno.Pk_IdentAluno))
                End If

            Next



            '----------------------------------------------------------------
            Dim dtRes As New DataTable

            ' The layout is order number, name, four cells per discipline, then process number.
            dtRes.Columns.Add("Num_Ordem", GetType(String))
            dtRes.Columns.Add("Nome", GetType(String))

            ' With 3 disciplines this adds FI1 to FD3, 12 columns, for 15 in total; the suffix j
            ' is the discipline's position in lDisciplinas.
            For j = 1 To lDisciplinas.Count

                dtRes.Columns.Add("FI" & j, GetType(String))
                dtRes.Columns.Add("FJ" & j, GetType(String))
                dtRes.Columns.Add("FM" & j, GetType(String))
                dtRes.Columns.Add("FD" & j, GetType(String))

            Next

            dtRes.Columns.Add("Num_Processo", GetType(String))

            dtRes.AcceptChanges()

            ' Find returns the first DTO for a student, so a student with two roster enrolments
            ' gets a single row built from the first one.
            For Each a In lAlunosRes

                Dim ldProxAluno As New List(Of String)


                Dim faltas = lFaltasAluno.Find(Function(l) l.PK_Aluno = a.Pk_IdentAluno)

                ' Students without a DTO, for example those whose enrolment record was not found,
                ' are left out.
                If faltas Is Nothing Then
                    Continue For
                End If


                ldProxAluno.Add(faltas.NumeroOrdem)
                ldProxAluno.Add(faltas.Nome)


                For Each d In lDisciplinas


                    ' Matches on both discipline and option group, mirroring the counting filter.
                    Dim fadisc = faltas.ListaFaltasPorDisciplina.Find(Function(f) f.FK_Disciplina = d.FK_Disciplina And f.FK_GrupoOpcaoDisciplinar = d.FK_GrupoOpcaoDisciplinar)

                    If Not fadisc Is Nothing Then
                        ldProxAluno.Add(utlSvc.IfZeroReturnVal(fadisc.NFaltasInjustificadas, "-"))
                        ldProxAluno.Add(utlSvc.IfZeroReturnVal(fadisc.NFaltasJustifucadas, "-"))
                        ldProxAluno.Add(utlSvc.IfZeroReturnVal(fadisc.NFaltasMaterial, "-"))
                        ldProxAluno.Add(utlSvc.IfZeroReturnVal(fadisc.NFaltasDisciplinar, "-"))
                    Else
                        ' Four placeholders keep the values aligned, so the array always holds 2 +
                        ' 4 × disciplines + 1 items.
                        ldProxAluno.Add("-")
                        ldProxAluno.Add("-")
                        ldProxAluno.Add("-")
                        ldProxAluno.Add("-")
                    End If

                Next

                ldProxAluno.Add(faltas.Processo)

                ' Values are placed by position, so their order must match the column order above.
                dtRes.Rows.Add(ldProxAluno.ToArray)

            Next

            Return dtRes

        End Function

        ''' <summary>
        ''' Produces one row per student per distinct year and class in the given school year,
        ''' sorted by student name.
        ''' </summary>
        Public Function DaListaAlunosAnoLectivoComTurma(ByVal anoLectivo As Integer, ByVal ordemAlfabetica As Boolean) As DataTable


            Dim svcUtil As New UtilService
            Dim dtRes As New DataTable

            dtRes.Columns.Add("Processo", GetType(Int32))
            dtRes.Columns.Add("Nome", GetType(String))
            ' The column name includes a trailing space, and consumers must use that exact name.
            dtRes.Columns.Add("Idade ", GetType(Int32))
            dtRes.Columns.Add("Ano", GetType(String))
            dtRes.Columns.Add("Turma", GetType(String))

            dtRes.AcceptChanges()

            ' DISTINCT over student, year and class designation means that several enrolment lines
            ' across offers and shifts of the same class yield only one row.
            Dim dtDBRes = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno, Turma.Columns.Fk_Ano, Turma.Columns.Designacao).From(Turma.Schema) _
                                            .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                            .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                            .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                            .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                            .Where(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo).ExecuteDataSet.Tables(0)


            Dim distAlunos = dtDBRes.Distinct(Matricula.Columns.Fk_Aluno)
            ' Student identities come from a separate database layer and are sorted by name, which
            ' gives the output order.
            Dim lAlunos = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(distAlunos).OrderAsc(DALIDENT.IdentAluno.Columns.Nome).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)()

            For Each a In lAlunos

                Dim pkAluno = a.Pk_IdentAluno

                ' A student placed in two classes in the same year gets two output rows.
                Dim rows = dtDBRes.Select(Matricula.Columns.Fk_Aluno & " = " & pkAluno)

                For Each r In rows

                    Dim pkAno As Integer, ano As String
                    Dim designacaoTurma As String

                    pkAno = r(Turma.Columns.Fk_Ano)
                    designacaoTurma = r(Turma.Columns.Designacao)

                    ano = ""

                    ' Only these three levels get a label; any other year leaves Ano as an empty
                    ' string.
                    Select Case (pkAno)
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                            ano = "10º"
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                            ano = "11º"
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                            ano = "12º"
                    End Select


                    ' Age is computed at today's date, so the same data gives different ages
                    ' depending on when it is printed.
                    dtRes.Rows.Add(a.NumeroProcesso, a.Nome, svcUtil.CalculaIdade(a.Nascimento, Now.Date), ano, designacaoTurma)

                Next

            Next

            Return dtRes
        End Function


    End Class

End Namespace
