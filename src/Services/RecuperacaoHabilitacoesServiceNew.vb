' Imports module grades from existing enrolments into per-student HabilitacoesRecorrente
' curricula. CallStuff runs the whole import at most once: it holds a shared lock, checks for a
' marker Log row, and then runs Recupera, Recupera2 and
' TransferenciaDeCursosServiceNew.TransitaCursos in that order. Recupera fetches course,
' discipline-line and module lookups keyed by enrolment id in a few batched queries. For each
' student without a record, it creates the curriculum through HabilitacoesServiceNew and fills it
' in. Recupera2 runs one wide join over every enrolment module row, groups the rows by student and
' course, finds or creates the record through DaHabilitacao, and copies the grades again,
' including ProvaRecuperacao. All writes go through the service's Guarda methods with the caller's
' user name.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports System.Collections.Generic
Imports SubSonic.Utilities
Imports System.Linq
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL.CustomDAL
Imports InovarMais.Core.Extensions.Utilities
Imports RecorrenteService.DALDTOs

Namespace Services
    Public Class RecuperacaoHabilitacoesServiceNew

        ''' <summary>
        ''' Shared, so the SyncLock in CallStuff serialises calls across every instance of the
        ''' class, not only within one object.
        ''' </summary>
        Shared Semaforo As Object = New Object()

        Sub New()
        End Sub

        ''' <summary>
        ''' The marker Log row is saved before any import work starts, so a later call returns early
        ''' even if an earlier run stopped partway.
        ''' </summary>
        Sub CallStuff(ByVal user As String)

            'semaforo para garantir que o código abaixo não é executado mais que uma vez seguida
            SyncLock (Semaforo)

                ' Loads the Log row whose ProgressKey equals this fixed key; if there is no such
                ' row, the object stays new.
                Dim Log As New DAL.Log(DAL.Log.Columns.ProgressKey, "0984d6fe-0490-42cb-9cff-69a92e03cc21")
                If Not Log.IsNew Then
                    Return
                End If
                Log.Data = DateTime.Now
                Log.Assuntos = "Importação Hab. e Cursos"
                Log.ProgressKey = "0984d6fe-0490-42cb-9cff-69a92e03cc21"
                ' Saved inside the lock, so a caller waiting on the lock finds the row and returns
                ' at the IsNew check.
                Log.Save()

                Dim std As New TransferenciaDeCursosServiceNew
                Me.Recupera(user)
                Me.Recupera2(user)
                std.TransitaCursos()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Starts from the enrolment ids referenced by Habilitacao rows and fills a
        ''' HabilitacoesRecorrente curriculum for each student who has none yet. The lookups are
        ''' built up front, so the loop itself only calls the service.
        ''' </summary>
        Sub Recupera(ByVal user As String)
            Dim srv As New HabilitacoesServiceNew
            Dim us As New UtilService

            ' Loads the whole table with no filter; only its Fk_Matricula values are used
            ' afterwards.
            Dim hab As HabilitacaoCollection = (New HabilitacaoCollection).Load()

            Dim lMatriculas As List(Of Integer) = hab.Distinct(Habilitacao.Columns.Fk_Matricula).ToList
            Dim lmat As List(Of Matricula) = DaListaMatriculas(lMatriculas)

            ' Distinct student ids of the loaded enrolments; they let the existing records be
            ' fetched with one IN query.
            Dim lAlunos = lmat.Distinct(Matricula.Columns.Fk_Aluno)

            ' Snapshot taken once, before the loop; each record created inside the loop is added to
            ' it, so a student with several enrolments gets one record.
            Dim habsExistentes As List(Of HabilitacoesRecorrente) = DB.Select().From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(lAlunos).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)().GetList()
            ' Enrolment id to course id. Enrolments whose lines do not join through to a course
            ' are absent from this map.
            Dim dMatriculaCurso As Dictionary(Of Integer, Integer) = DaCursoDaMatricula(lMatriculas)

            Dim dMatriculaDisciplinas As Dictionary(Of Integer, DataRow()) = DaDisciplinasDaMatricula(lMatriculas)
            Dim dMatriculaModulos As Dictionary(Of Integer, DataRow()) = DaModulosDasMatriculas(lMatriculas)

            For Each mat As Matricula In lmat

                Dim idAluno As Integer = mat.Fk_Aluno
                ' An enrolment with no line that joins through to a course is skipped.
                Dim idCurso As Integer
                If Not dMatriculaCurso.TryGetValue(mat.Pk_Matricula, idCurso) Then
                    Continue For
                End If

                Dim hab2 = habsExistentes.Find(Function(x) x.Fk_Aluno = idAluno)
                'se já existir uma habilitacao para o aluno não faz nada.
                If hab2 IsNot Nothing Then
                    Continue For
                End If

                srv.CriaCurriculoNasHabilitacoes(idCurso, idAluno)
                habsExistentes.Add(New HabilitacoesRecorrente(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno))
                ' Reloads the student's records after creating them, so hdt carries the discipline
                ' and module lists just created.
                Dim lHab As List(Of DTOHabilitacaoDoAluno) = srv.DaListaHabilitacoesDoAluno(idAluno)

                ' Picks the record for this enrolment's course, since the student may also have
                ' records for other courses.
                Dim hdt As DTOHabilitacaoDoAluno = lHab.Find(Function(x) x.FK_Curso = idCurso)

                ' Both helper maps add an entry, possibly an empty array, for every id in
                ' lMatriculas. lmat was loaded from those same ids, so each enrolment here finds
                ' its key.
                Dim dtDisciplinasDaMatricula As DataRow() = dMatriculaDisciplinas(mat.Pk_Matricula)
                Dim dtModulos As DataRow() = dMatriculaModulos(mat.Pk_Matricula)

                For Each row As DataRow In dtDisciplinasDaMatricula

                    Dim idDiscip As Integer = us.TryGetValue(Of Integer)(row(DAL.Disciplina.Columns.Pk_Disciplina), 0)
                    Dim idGrupo As Integer = us.TryGetValue(Of Integer)(row(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar), 0)

                    ' Matching on discipline and option group together keeps a discipline offered
                    ' in two option groups tied to the right curriculum line.
                    Dim dt = hdt.ListaDisciplinasHabilitacao.Find(Function(x) x.FK_Disciplina = idDiscip And x.FK_GrupoOpcaoDisciplinar = idGrupo)

                    If dt Is Nothing Then
                        Continue For
                    End If

                    dt.ClassificacaoFinal = us.TryGetValue(Of Double)(row(DAL.LinhaMatricula.Columns.ClassificacaoFinal), 0)

                    Dim idLinha As Double = us.TryGetValue(Of Double)(row(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula), 0)

                    ' For a Double, Nothing compares as 0. A line whose key is missing or
                    ' unreadable (TryGetValue default 0) is therefore skipped after its
                    ' classification is set.
                    If idLinha = Nothing Then
                        Continue For
                    End If

                    ' Keeps only this enrolment's module rows that belong to the current line.
                    Dim lRows_ As IEnumerable(Of DataRow) = dtModulos.Where(Function(x) x.Try(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula, 0) = idLinha)

                    For Each row_ As DataRow In lRows_
                        Dim idMod As Integer = us.TryGetValue(Of Integer)(row_("Fk_ModuloCurricular"), 0)

                        Dim md = dt.ListaModulos.Find(Function(x) x.FK_Modulo = idMod)
                        If md Is Nothing Then
                            Continue For
                        End If
                        md.Nota = us.TryGetValue(Of Double)(row_("Nota"), 0)
                        ' Values that are not dates are stored as 1900-01-01 instead of leaving
                        ' DataNota unset.
                        md.DataNota = If(Not IsDate(row_("DataNota")), New Date(1900, 1, 1), CDate(row_("DataNota")))
                        md.NotaEquivalencia = us.TryGetValue(Of Boolean)(row_("NotaPorEquivalencia"), False)
                        ' Every module filled from a row gets situation 6; modules with no
                        ' matching row keep their current values.
                        md.FK_Situacao = 6
                    Next

                    ' Saved once per discipline. Disciplines skipped by the Continue statements
                    ' above are not saved here.
                    srv.GuardaModulos(dt.ListaModulos, user)

                Next

                ' The disciplines and the habilitation are saved after all lines, so the
                ' ClassificacaoFinal values set in the loop are included.
                srv.GuardaDisciplinas(hdt.ListaDisciplinasHabilitacao, user)
                srv.GuardaHabilitacao(hdt, user)
            Next

        End Sub

        Private Function DaListaMatriculas(ByVal lIDsMatricula As List(Of Integer)) As List(Of Matricula)
            Return DB.Select().From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).In(lIDsMatricula).ExecuteAsCollection(Of MatriculaCollection)().GetList()
        End Function

        ''' <summary>
        ''' Joins each enrolment to its course through line, offering shift, curricular offering and
        ''' matrix. If an enrolment reaches two courses, the later row overwrites the earlier one.
        ''' For example, rows (10,3) then (10,5) leave result(10) = 5.
        ''' </summary>
        Private Function DaCursoDaMatricula(ByVal lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, Integer)

            Dim query As SqlQuery = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Curso.Columns.Pk_Curso).
                From(Matricula.Schema).
                InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn).
                InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).
                InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).
                InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
                InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn)

            Dim dt As DataTable = query.Where(Matricula.Columns.Pk_Matricula).In(lIDsMatriculas).ExecuteDataSet.Tables(0)

            Dim result As New Dictionary(Of Integer, Integer)

            For Each row As DataRow In dt.Rows
                ' The indexer assignment overwrites duplicates instead of throwing, which is what
                ' makes the later row win.
                result(row.Try(Matricula.Columns.Pk_Matricula, 0)) = row.Try(Curso.Columns.Pk_Curso, 0)
            Next

            Return result
        End Function


        ''' <summary>
        ''' Returns one row per enrolment line, with its discipline, option group and final
        ''' classification, split into arrays by enrolment id.
        ''' </summary>
        Private Function DaDisciplinasDaMatricula(ByVal lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, DataRow())

            Dim result As New Dictionary(Of Integer, DataRow())

            Dim dt As DataTable = DB.Select(
                                         "DISTINCT " & LinhaMatricula.Columns.Fk_Matricula,
                                         LinhaMatricula.Columns.Pk_LinhaMatricula, Disciplina.Columns.Pk_Disciplina,
                                         MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar,
                                            LinhaMatricula.Columns.ClassificacaoFinal
                                      ).
                   From(LinhaMatricula.Schema).
                   InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).
                   InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).
                   InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
                   InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).
                   Where(LinhaMatricula.Columns.Fk_Matricula).In(lIDsMatriculas).ExecuteDataSet().Tables(0)

            ' Every requested id gets an entry, even an empty array, which the indexing in
            ' Recupera relies on.
            For Each id As Integer In lIDsMatriculas
                Dim rows As DataRow() = dt.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & id)
                result(id) = rows
            Next

            Return result
        End Function

        Private Function DaModulosDasMatriculas(ByVal lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, DataRow())
            Dim result As New Dictionary(Of Integer, DataRow())

            ' Raw SQL over the _tmp module tables; one row per module grade of an enrolment line.
            Dim q As String = "select Fk_Matricula,Pk_LinhaMatricula,Nota,DataNota,NotaPorEquivalencia,Fk_ModuloCurricular "
            q = q & "From m_LinhaMatricula "
            q = q & "join m_LinhaMatriculaModulo_tmp on pk_linhamatricula = Fk_LinhaMatricula "
            q = q & "join m_DistribuicaoModulo_tmp on fk_distribuicaomodulo = Pk_DistribuicaoModulo "
            ' The id list is spliced into the SQL text rather than passed as parameters.
            q = q & "Where Fk_Matricula In " & UtilService.BuildIN(lIDsMatriculas, "")

            Dim service As New UtilService
            Dim dt As DataTable = service.GetDataSet(GalmelioRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, q).Tables(0)

            ' Each id gets its own filtered array, empty when the enrolment has no module rows.
            For Each id As Integer In lIDsMatriculas
                Dim rows As DataRow() = dt.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & id)
                result(id) = rows
            Next

            Return result
        End Function

        ''' <summary>
        ''' Walks every module grade row in the database, not only those reached by Recupera. For
        ''' each student and course pair, it copies classifications and module grades, including
        ''' ProvaRecuperacao, into that pair's record.
        ''' </summary>
        Sub Recupera2(ByVal user As String)

            Dim us As New UtilService
            Dim srv As New HabilitacoesServiceNew

            ' The final ON clause closes the nested join that ties C_ModuloCurricular to
            ' M_DistribuicaoModulo_tmp. There is no WHERE clause, so all enrolments are read.
            Dim q As String = "SELECT C_Curso.PK_Curso, C_Curso.Nome, C_Disciplina.PK_Disciplina, C_Disciplina.NomeExtenso, C_MatrizCurricular.FK_GrupoOpcaoDisciplinar, M_Turma.PK_Turma, M_Turma.FK_Ano, M_Turma.AnoLectivo, M_Turma.Designacao, M_LinhaMatricula.ClassificacaoFinal, M_Matricula.FK_Aluno, C_ModuloCurricular.PK_ModuloCurricular, C_ModuloCurricular.Numero, C_ModuloCurricular.Codigo, C_ModuloCurricular.Designacao AS Expr1, M_LinhaMatriculaModulo_tmp.Nota, M_LinhaMatriculaModulo_tmp.DataNota, M_LinhaMatriculaModulo_tmp.ProvaRecuperacao, M_LinhaMatriculaModulo_tmp.NotaPorEquivalencia, C_MatrizCurricular.Fk_ComponenteFormacao FROM C_ModuloCurricular INNER JOIN C_Curso INNER JOIN C_MatrizCurricular ON C_Curso.PK_Curso = C_MatrizCurricular.FK_Curso INNER JOIN C_DistribuicaoCurricular ON C_MatrizCurricular.PK_MatrizCurricular = C_DistribuicaoCurricular.FK_MatrizCurricular INNER JOIN C_Disciplina ON C_MatrizCurricular.FK_Disciplina = C_Disciplina.PK_Disciplina INNER JOIN M_OfertaCurricular ON C_MatrizCurricular.PK_MatrizCurricular = M_OfertaCurricular.FK_MatrizCurricular INNER JOIN M_OfertaTurno ON M_OfertaCurricular.PK_OfertaCurricular = M_OfertaTurno.FK_OfertaCurricular INNER JOIN M_Turma ON M_OfertaCurricular.FK_Turma = M_Turma.PK_Turma INNER JOIN M_LinhaMatricula ON M_OfertaTurno.PK_OfertaTurno = M_LinhaMatricula.FK_OfertaTurno INNER JOIN M_Matricula ON M_LinhaMatricula.FK_Matricula = M_Matricula.PK_Matricula INNER JOIN M_LinhaMatriculaModulo_tmp ON M_LinhaMatricula.PK_LinhaMatricula = M_LinhaMatriculaModulo_tmp.FK_LinhaMatricula INNER JOIN M_DistribuicaoModulo_tmp ON M_LinhaMatriculaModulo_tmp.FK_DistribuicaoModulo = M_DistribuicaoModulo_tmp.PK_DistribuicaoModulo ON C_ModuloCurricular.PK_ModuloCurricular = M_DistribuicaoModulo_tmp.FK_ModuloCurricular"

            Dim dt As DataTable = (New UtilService).GetDataSet(GalmelioRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, q).Tables(0)
            dt.UnNullify()

            ' ToTable(True, ...) returns distinct (Fk_Aluno, Pk_Curso) pairs. For example, five
            ' module rows of student 7 in course 2 become one pair.
            Dim dt2 = dt.DefaultView.ToTable(True, DAL.Matricula.Columns.Fk_Aluno, DAL.Curso.Columns.Pk_Curso)


            For Each row As DataRow In dt2.Rows
                Dim idAluno As Integer = CInt(row(DAL.Matricula.Columns.Fk_Aluno))
                Dim idCurso As Integer = CInt(row(DAL.Curso.Columns.Pk_Curso))
                ' Collects all module rows of that pair, across however many enrolments the
                ' student has in the course.
                Dim rowsAlunoCurso As DataRow() = dt.Select(DAL.Matricula.Columns.Fk_Aluno & " = " & idAluno & " AND " & DAL.Curso.Columns.Pk_Curso & " = " & idCurso)

                ' Creates the curriculum first when the pair has no record yet, so hab always
                ' comes from a stored record.
                Dim hdt As DAL.HabilitacoesRecorrente = DaHabilitacao(idAluno, idCurso)
                Dim hab As DTOHabilitacaoDoAluno = srv.DaHabilitacaoDoAluno(hdt.Pk_HabilitacoesRecorrente)


                For Each dRow As DTOHabilitacaoDisciplina In hab.ListaDisciplinasHabilitacao

                    Dim idDiscip As Integer = dRow.FK_Disciplina
                    Dim idGrupo As Integer = dRow.FK_GrupoOpcaoDisciplinar

                    ' Several rows usually match, one per module of the discipline.
                    Dim dRowData As List(Of DataRow) = rowsAlunoCurso.Where(Function(x) x.Try(DAL.Disciplina.Columns.Pk_Disciplina, 0) = idDiscip And x.Try(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0) = idGrupo).ToList()

                    If dRowData.Count = 0 Then
                        Continue For
                    End If

                    ' The classification is taken from the first matching row.
                    dRow.ClassificacaoFinal = us.TryGetValue(Of Double)(dRowData(0)(DAL.LinhaMatricula.Columns.ClassificacaoFinal), 0)

                    For Each mod_ As DTOHabilitacaoDisciplinaModulo In dRow.ListaModulos
                        Dim idMod As Integer = mod_.FK_Modulo

                        ' Find returns the first row for the module, so when the same module has
                        ' several rows, the earliest in query order is used.
                        Dim mRow As DataRow = dRowData.Find(Function(x) x.Try(DAL.ModuloCurricular.Columns.Pk_ModuloCurricular, 0) = idMod)
                        If mRow Is Nothing Then
                            Continue For
                        End If

                        mod_.Nota = us.TryGetValue(Of Double)(mRow.Item("Nota"), 0)
                        ' Goes through TryGetValue with the same 1900-01-01 default that Recupera
                        ' applies through IsDate.
                        mod_.DataNota = us.TryGetValue(Of DateTime)(mRow.Item("DataNota"), New DateTime(1900, 1, 1))
                        mod_.NotaEquivalencia = us.TryGetValue(Of Boolean)(mRow.Item("NotaPorEquivalencia"), False)
                        mod_.ProvaRecuperacao = us.TryGetValue(Of Boolean)(mRow.Item("ProvaRecuperacao"), False)
                        mod_.FK_Situacao = 6


                    Next

                    srv.GuardaModulos(dRow.ListaModulos, user)
                Next

                ' Only modules and disciplines are saved in this method; the habilitation record
                ' from DaHabilitacao is not passed to GuardaHabilitacao.
                srv.GuardaDisciplinas(hab.ListaDisciplinasHabilitacao, user)
            Next

        End Sub

        ''' <summary>
        ''' Looks up the record by student and course. If none is found, it creates the curriculum
        ''' and repeats the same query, returning whatever that second query yields.
        ''' </summary>
        Private Function DaHabilitacao(ByVal idAluno As Integer, ByVal idCurso As Integer) As DAL.HabilitacoesRecorrente
            Dim result As DAL.HabilitacoesRecorrente

            Dim srv As New HabilitacoesServiceNew

            result = DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteSingle(Of DAL.HabilitacoesRecorrente)()

            ' Treats both a missing row and a returned object with key 0 as not found.
            If result Is Nothing OrElse result.Pk_HabilitacoesRecorrente = 0 Then
                srv.CriaCurriculoNasHabilitacoes(idCurso, idAluno)

                result = DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteSingle(Of DAL.HabilitacoesRecorrente)()

            End If

            Return result
        End Function

    End Class

End Namespace
