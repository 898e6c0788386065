' Supports moving students between classes and maintaining their qualification records in a school
' database, using SubSonic query builders and generated record classes. The list functions return
' small DataTables of classes, disciplines and enrolled students for a caller to choose from.
' FazMudanca writes a log entry and then loads the discipline tables of the origin and destination
' classes into dadosDE and dadosPARA. Only after that do the two private move helpers run, and
' both of them read those fields. CriaHabilitacoesDisciplinas and Unificacao work on their own
' queries: the first creates missing qualification records for a school year, and the second
' merges one student's records into a single record.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL
Imports RecorrenteService.DALDTOs
Imports SubSonic

Namespace Services
Public Class AuxilioService
    ''' <summary>
    ''' Holds the DaDTDisciplinas rows of the class being left. FazMudanca fills it and both move
    ''' helpers read it, so the instance carries state from one call to the next.
    ''' </summary>
    Private dadosDE As DataTable
    ''' <summary>
    ''' Holds the DaDTDisciplinas rows of the destination class. The helpers look up the matching
    ''' discipline and option group here.
    ''' </summary>
    Private dadosPARA As DataTable

    ''' <summary>
    ''' The ID column holds curricular-matrix keys, which are the same values
    ''' PassaSumariosDeUmaTurmaParaOutra compares with lMatrizes. DISTINCT collapses a matrix that
    ''' is offered more than once in the class.
    ''' </summary>
    Public Function DaListaDisciplinasDaTurma(ByVal idTurma As Integer) As DataTable
        Return DAL.DB.Select("DISTINCT " & DAL.MatrizCurricular.Columns.Pk_MatrizCurricular & " AS ID", DAL.Disciplina.Columns.NomeExtenso & " AS Disciplina").From(DAL.MatrizCurricular.Schema).InnerJoin(DAL.OfertaCurricular.Fk_MatrizCurricularColumn, DAL.MatrizCurricular.Pk_MatrizCurricularColumn).InnerJoin(DAL.Disciplina.Pk_DisciplinaColumn, DAL.MatrizCurricular.Fk_DisciplinaColumn).Where(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteDataSet().Tables(0)
    End Function

    ''' <summary>
    ''' Builds Key/Value pairs of class id and label for the classes of one school year.
    ''' </summary>
    Public Function DaTurmaParaAuxilioMT(ByVal anoLectivo As Integer) As DataTable
        Dim lt As DAL.TurmaCollection = New DAL.TurmaCollection().Where(DAL.Turma.Columns.AnoLectivo, anoLectivo).Load
        Dim dt As New DataTable

        dt.Columns.Add("Key", GetType(Integer))
        dt.Columns.Add("Value", GetType(String))
        ' Accepting changes on the still-empty table does not affect the rows added later, which
        ' remain in the Added state.
        dt.AcceptChanges()
        For Each t As DAL.Turma In lt
            Dim ano As String = ""
            ' Only three year levels get a prefix; any other Fk_Ano leaves the label as the bare
            ' designation. For example, a class at Nivel_ID_Mais_11 named "B" becomes "11º B".
            Select Case t.Fk_Ano
                Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                    ano = "10º "
                Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                    ano = "11º "
                Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                    ano = "12º "
            End Select
            dt.Rows.Add(t.Pk_Turma, ano & t.Designacao)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Enrolments come from one database and student names from the identity database, which is
    ''' queried once with an IN list.
    ''' </summary>
    Public Function DaListaAlunos(ByVal idTurma As Integer) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("IDMatricula", GetType(Integer))
        dt.Columns.Add("Nome", GetType(String))
        dt.AcceptChanges()
        ' Each enrolment has one line per shift, so DISTINCT reduces the result to one row per
        ' enrolment that has any line in a shift of this class.
        Dim tm As DataTable = DAL.DB.Select("DISTINCT " & DAL.Matricula.Columns.Pk_Matricula, DAL.Matricula.Columns.Fk_Aluno).From(DAL.Matricula.Schema).InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn).InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).Where(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteDataSet.Tables(0)
        Dim lIDAluno As List(Of Integer) = Data.DataTables.Distinct(Of Integer)(tm, DAL.Matricula.Columns.Fk_Aluno)
        ' Loads every needed identity record in a single round trip, so the loop below matches
        ' names in memory instead of querying once per row.
        Dim la As List(Of DALIDENT.IdentAluno) = (From p As DALIDENT.IdentAluno In DALIDENT.DB.Select.From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(lIDAluno).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)() Select p).ToList
        For Each dr As DataRow In tm.Rows
            Dim idAluno As Integer = dr(DAL.Matricula.Columns.Fk_Aluno)
            ' Every student id must have an identity record. If Find returns Nothing, reading Nome
            ' on the next line throws.
            Dim a = la.Find(Function(x) x.Pk_IdentAluno = idAluno)
            dt.Rows.Add(dr(DAL.Matricula.Columns.Pk_Matricula), a.Nome)
        Next
        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>
    ''' The order of steps matters. The log is saved first, and both discipline tables are read
    ''' before anything changes, so the summary move and the enrolment move both map shifts as they
    ''' stood at the start. With origin 5 and destination 7, the log subject is "Mudança de Turma
    ''' de:5 para 7".
    ''' </summary>
    Public Sub FazMudanca(ByVal lMatriculas As List(Of Integer), ByVal idTurmaDe As Integer, ByVal idTurmaPara As Integer, ByVal lMatrizes As List(Of Integer), ByVal user As String)
        'guardar log
        Dim l As New DAL.Log
        l.Assuntos = "Mudança de Turma de:" & idTurmaDe & " para " & idTurmaPara
        l.Data = Date.Now
        l.Save(user)
        'antes de mais vamos buscar uma DT de disciplinas.
        Me.dadosDE = DaDTDisciplinas(idTurmaDe)
        Me.dadosPARA = DaDTDisciplinas(idTurmaPara)
        'Sumários agora
        Me.PassaSumariosDeUmaTurmaParaOutra(idTurmaDe, idTurmaPara, lMatrizes)
        ' aqui mudamos as matrículas.
        Me.PassaMatriculasDeUmaTurmaParaOutra(lMatriculas)

    End Sub

    ''' <summary>
    ''' For each origin row whose matrix is in lMatrizes, finds destination rows with the same
    ''' discipline and option group. Every summary of the origin shift is then re-created on a
    ''' destination shift and the original is deleted, so summary keys change.
    ''' </summary>
    Private Sub PassaSumariosDeUmaTurmaParaOutra(ByVal idTurmaDe As Integer, ByVal idTurmaPara As Integer, ByVal lMatrizes As List(Of Integer))
        ' Loads all summaries of the origin class once; the loop filters them by shift in memory.
        Dim lSumarios = (From p As DAL.ProfessorSumario In New DAL.ProfessorSumarioCollection().Where(DAL.ProfessorSumario.Columns.Fk_Turma, idTurmaDe).Load()).ToList
        For Each dr As DataRow In Me.dadosDE.Rows
            Dim idDisciplina As Integer = dr(DAL.MatrizCurricular.Columns.Fk_Disciplina)
            Dim idGrupo As Integer = dr(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
            Dim idTurno As Integer = dr(DAL.OfertaTurno.Columns.Pk_OfertaTurno) 'turno da disciplina 1ª turma
            Dim idProfessorAula As Integer = dr(DAL.ProfessorTurno.Columns.Fk_Professor) 'professor da disciplina 1ª turma
            Dim idMatrizCurricular As Integer = dr(DAL.MatrizCurricular.Columns.Pk_MatrizCurricular)
            Dim idDisciplinaTurma2 As Integer
            Dim idGrupoTurma2 As Integer
            ' Skips rows whose matrix was not chosen, so an empty lMatrizes moves no summaries.
            If Not lMatrizes.Contains(idMatrizCurricular) Then
                Continue For
            End If

            Dim dt As DataTable = Me.dadosPARA
            ' Como pode haver mais do que um turno na turma 1, vamos buscar onde a disciplina da turma 1 já está na turma 2.
            Dim rows As DataRow() = dt.Select(DAL.MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & idGrupo)
            ' If the discipline has no counterpart in the destination class, its summaries stay in
            ' the origin class.
            If rows.Length = 0 Then
                Continue For
            End If
            ' When several destination shifts match, the first one receives the summaries, unless
            ' another one has the summaries' teacher.
            Dim dr2 As DataRow = rows(0)
            idDisciplinaTurma2 = dr2(DAL.MatrizCurricular.Columns.Fk_Disciplina)
            idGrupoTurma2 = dr2(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
            Dim idTurnoTurma2 As Integer = dr2(DAL.OfertaTurno.Columns.Pk_OfertaTurno) 'Turno da disciplina na 2ª turma
            Dim idProfessor2 As Integer = dr2(DAL.ProfessorTurno.Columns.Fk_Professor) 'possivel professor na 2ª turma
            ' Only the first matching row's teacher is tested here. A teacher on a later matching
            ' row does not prevent this skip.
            If idProfessor2 = 0 Then
                Continue For 'Nada feito, a 2ª turma não tem professor.
            End If
            ' Takes every summary of the origin shift, whatever teacher recorded it.
            Dim ls = lSumarios.FindAll(Function(x) x.Fk_OfertaTurno = idTurno)
            For Each s In ls
                ' The copy gets a new key. Every field is carried over except the module
                ' distribution, shift, class and teacher.
                Dim ss As New DAL.ProfessorSumario
                ss.DataGravacao = s.DataGravacao
                ss.DataSumario = s.DataSumario
                ss.DescricaoSumario = s.DescricaoSumario
                ss.Fk_Disciplina = s.Fk_Disciplina
                ' The module-distribution link is reset to 0 rather than copied.
                ss.Fk_DistribuicaoModulo = 0
                ' This is provisional; the different-teacher branch may replace it with another
                ' destination shift.
                ss.Fk_OfertaTurno = idTurnoTurma2
                ss.Fk_TempoLectivo = s.Fk_TempoLectivo
                ss.Fk_Turma = idTurmaPara
                ss.HoraFim = s.HoraFim
                ss.HoraInicio = s.HoraInicio
                ss.NumeroSumario = s.NumeroSumario
                ss.SumarioAulasConjuntas = s.SumarioAulasConjuntas
                ' se o professor for o mesmo não importa as disciplinas
                If idProfessorAula = idProfessor2 Then
                    ss.Fk_Professor = idProfessor2
                Else ' Disciplinas não com o mesmo professor. 
                    ' Searches all matching destination rows for the origin teacher, reading a
                    ' missing teacher as 0. For example, with origin teacher 8 and destination
                    ' rows for teachers 5 and 8, the row for teacher 8 supplies the shift.
                    Dim lrow = rows.Where(Function(x) Data.DataRows.Try(Of Integer)(x, DAL.ProfessorTurno.Columns.Fk_Professor, 0) = idProfessorAula)
                    ' With no such row, Exit For leaves the loop over summaries. This summary and
                    ' the rest of this shift's summaries stay in the origin class, and the outer
                    ' loop moves on to the next origin row.
                    If lrow.Count = 0 Then
                        Exit For
                    End If
                    ss.Fk_Professor = idProfessorAula
                    ' If several rows carry the origin teacher, the first row's shift is used.
                    ss.Fk_OfertaTurno = lrow.First()(DAL.OfertaTurno.Columns.Pk_OfertaTurno)
                End If
                'Guardar 
                ss.Save()
                'Apagar
                DAL.ProfessorSumario.Delete(s.Pk_ProfessorSumario)
            Next
        Next
    End Sub

    ''' <summary>
    ''' For each enrolment, moves every line that sits in an origin-class shift to the first
    ''' destination shift with the same discipline and option group. Lines with no origin or
    ''' destination match are left as they are.
    ''' </summary>
    Private Sub PassaMatriculasDeUmaTurmaParaOutra(ByVal lMatriculas As List(Of Integer))

        ' Loads all lines of the listed enrolments in one query; the loop then groups them by
        ' enrolment in memory.
        Dim lLinhas = (From l As DAL.LinhaMatricula In DAL.DB.Select.From(DAL.LinhaMatricula.Schema).Where(DAL.LinhaMatricula.Columns.Fk_Matricula).In(lMatriculas).ExecuteAsCollection(Of DAL.LinhaMatriculaCollection)() Select l).ToList
        For Each idMatricula In lMatriculas
            Dim lls = lLinhas.FindAll(Function(x) x.Fk_Matricula = idMatricula)
            Dim obj As New DAL.LinhaMatriculaCollection
            For Each l As DAL.LinhaMatricula In lls
                ' Lines in shifts of other classes find no origin row and are skipped. When one
                ' shift has several teacher rows, the first one is enough because discipline and
                ' group are the same on each.
                Dim dr = Me.dadosDE.Select(DAL.OfertaTurno.Columns.Pk_OfertaTurno & " = " & l.Fk_OfertaTurno).FirstOrDefault
                If dr Is Nothing Then
                    Continue For
                End If
                Dim idDisciplina As Integer = dr(DAL.MatrizCurricular.Columns.Fk_Disciplina)
                Dim idGrupo As Integer = dr(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
                ' Unlike the summary move, lMatrizes does not apply here, so every discipline with
                ' a counterpart moves. The first matching destination shift is used regardless of
                ' teacher.
                Dim dr2 = Me.dadosPARA.Select(DAL.MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & idGrupo).FirstOrDefault
                If dr2 Is Nothing Then
                    Continue For
                End If
                Dim idTurno2 As Integer = dr2(DAL.OfertaTurno.Columns.Pk_OfertaTurno)
                ' Changes the loaded record in place. Only the records added to obj are saved.
                l.Fk_OfertaTurno = idTurno2
                obj.Add(l)
            Next
            ' Saves the changed lines of one enrolment together. When nothing matched, the
            ' collection is empty.
            obj.BatchSave()
        Next
    End Sub

    ''' <summary>
    ''' Returns one row per discipline, option group, shift and teacher of the class. Teacher
    ''' assignments with Activo equal to 0 are left out; a shift with no teacher gives teacher 0.
    ''' </summary>
    Private Function DaDTDisciplinas(ByVal idTurma As Integer) As DataTable
        ' AndExpression and CloseExpression put the Activo test in parentheses, so the OR cannot
        ' widen the class filter. The IS NULL branch keeps shifts for which the left outer join
        ' found no assignment.
        Dim dr As DataTable = DAL.DB.Select("DISTINCT " & DAL.MatrizCurricular.Columns.Fk_Disciplina, DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, DAL.OfertaTurno.Columns.Pk_OfertaTurno, DAL.ProfessorTurno.Columns.Fk_Professor, DAL.MatrizCurricular.Columns.Pk_MatrizCurricular).From(DAL.MatrizCurricular.Schema).InnerJoin(DAL.OfertaCurricular.Fk_MatrizCurricularColumn, DAL.MatrizCurricular.Pk_MatrizCurricularColumn).InnerJoin(DAL.OfertaTurno.Fk_OfertaCurricularColumn, DAL.OfertaCurricular.Pk_OfertaCurricularColumn).LeftOuterJoin(DAL.ProfessorTurno.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn).Where(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).AndExpression(DAL.ProfessorTurno.Columns.Activo).IsNotEqualTo(0).Or(DAL.ProfessorTurno.Columns.Activo).IsNull().CloseExpression().ExecuteDataSet().Tables(0)
        ' Null-free values are needed because both move helpers convert the teacher column
        ' straight to Integer.
        Data.DataTables.UnNullify(dr)
        Return dr
    End Function

    ''' <summary>
    ''' For each enrolment line of the year, resolves the official course for the line's course
    ''' code. If the student has no record for that course, builds the curriculum and then passes
    ''' the enrolment's disciplines and grades to MatriculaService.
    ''' </summary>
    Public Sub CriaHabilitacoesDisciplinas(ByVal anoLectivo As Integer, ByVal user As String)
        ' There is no DISTINCT here, so each enrolment appears once per line. The repeats are
        ' absorbed by the check on lh, because each newly created record is added to lh below.
        Dim dt As DataTable = DAL.DB.Select(DAL.Matricula.Columns.Pk_Matricula, DAL.Matricula.Columns.Fk_Aluno, DAL.Curso.Columns.CodigoInterno).From(DAL.Matricula.Schema).InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn).InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn).InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(DAL.Curso.Pk_CursoColumn, DAL.MatrizCurricular.Fk_CursoColumn).Where(DAL.Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo).ExecuteDataSet.Tables(0)
        ' Loads the existing records of all students in the year once, so each row is checked in
        ' memory.
        Dim lh As List(Of DAL.HabilitacoesRecorrente) = DAL.DB.Select.From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).In(Data.DataTables.Distinct(Of Integer)(dt, DAL.Matricula.Columns.Fk_Aluno)).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteCollection)().ToList
        For Each dr As DataRow In dt.Rows
            Dim idAluno As Integer = dr(DAL.Matricula.Columns.Fk_Aluno)
            Dim idMatricula As Integer = dr(DAL.Matricula.Columns.Pk_Matricula)
            Dim codigoInternoCurso As Integer = dr(DAL.Curso.Columns.CodigoInterno)
            ' Several courses can share an internal code, and only the one flagged CursoOficial is
            ' used; with none, the student is skipped.
            Dim curso As DAL.Curso = DAL.DB.Select.From(DAL.Curso.Schema).Where(DAL.Curso.Columns.CodigoInterno).IsEqualTo(codigoInternoCurso).And(DAL.Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of DAL.Curso)()
            If curso Is Nothing Then
                Continue For
            End If
            Dim idCurso As Integer = curso.Pk_Curso
            ' A record counts as existing only when both the student and the official course id
            ' match.
            Dim hab As DAL.HabilitacoesRecorrente = lh.Find(Function(x) x.Fk_Aluno = idAluno And x.Fk_Curso = idCurso)
            If Not hab Is Nothing Then
                Continue For
            End If
            'Caso seja um curso de continuação temos que tratar as habilitações e o currículo até aos anos anteriores.
            Dim dr2 As DataTable = DAL.DB.Select(DAL.Curso.Columns.CodigoInterno, DAL.MatrizCurricular.Columns.Fk_Disciplina, DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, DAL.MatrizCurricular.Columns.Fk_ComponenteFormacao, DAL.LinhaMatricula.Columns.Pk_LinhaMatricula, DAL.OfertaTurno.Columns.Pk_OfertaTurno, DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, DAL.LinhaMatricula.Columns.ClassificacaoFinal, DAL.Turma.Columns.Fk_Ano).From(DAL.LinhaMatricula.Schema).InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(DAL.Curso.Pk_CursoColumn, DAL.MatrizCurricular.Fk_CursoColumn).InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn).Where(DAL.LinhaMatricula.Columns.Fk_Matricula).IsEqualTo(dr(DAL.Matricula.Columns.Pk_Matricula)).ExecuteDataSet().Tables(0)
            Dim codigoInternoCurso2 As Integer = dr2.Rows(0)(DAL.Curso.Columns.CodigoInterno)
            ' The year passed on is the year of the first line's class.
            Dim anoTurma As Integer = dr2.Rows(0)(DAL.Turma.Columns.Fk_Ano)
            Dim sh As New HabilitacoesServiceNew
            ' Must run before the record is read by student and course further down.
            sh.CriaCurriculoNasHabilitacoes(idCurso, idAluno)
            Dim lIdDisciplinaMatricula As New List(Of DALDTOs.DTODisciplinasMatriculaNew)
            For Each drIN As DataRow In dr2.Rows
                Dim idDisciplina As Integer = drIN(DAL.MatrizCurricular.Columns.Fk_Disciplina)
                Dim idGrupoOpcaoDisciplinar As Integer = drIN(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
                Dim idLinhaMatricula As Integer = drIN(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula)
                Dim idOfertaTurno As Integer = drIN(DAL.OfertaTurno.Columns.Pk_OfertaTurno)
                Dim idSituacao As Integer = drIN(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula)
                ' The final grade and the other columns are converted directly. Unlike in
                ' DaDTDisciplinas, nothing replaces nulls here, so a null value fails the
                ' conversion.
                Dim classifFinal As Integer = drIN(DAL.LinhaMatricula.Columns.ClassificacaoFinal)
                Dim idComponente As Integer = drIN(DAL.MatrizCurricular.Columns.Fk_ComponenteFormacao)
                ' The DTO gets a fixed date of 1 January 1900, an empty string and 0 for its
                ' remaining values. Only the ids, situation, grade and component come from the
                ' enrolment line.
                lIdDisciplinaMatricula.Add(New DALDTOs.DTODisciplinasMatriculaNew(idDisciplina, idGrupoOpcaoDisciplinar, idLinhaMatricula, idOfertaTurno, idSituacao, New Date(1900, 1, 1), classifFinal, "", 0, idComponente))
            Next
            ' Read by student and course after CriaCurriculoNasHabilitacoes has run for this student.
            Dim h As DAL.HabilitacoesRecorrente = DAL.DB.Select.From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteSingle(Of DAL.HabilitacoesRecorrente)()
            ' Adding h to lh makes the later rows of the same student and course skip at the
            ' existence check. h must exist here, or the next call fails when reading its key.
            lh.Add(h)
            Dim smat As New MatriculaService
            smat.ActualizaHabilitacoes(idAluno, h.Pk_HabilitacoesRecorrente, lIdDisciplinaMatricula, anoTurma, user)
        Next

    End Sub

    ''' <summary>
    ''' Takes no parameters; the class ids and course ids are fixed in the code. For students in
    ''' those classes, the first record for course 20 becomes the main record, and every other
    ''' course-3 record of the student is folded into it. Afterwards the source modules, disciplines
    ''' and records are deleted.
    ''' </summary>
    Public Sub Unificacao()
        ' DISTINCT gives one row per student with any enrolment line in the listed classes.
        Dim dtm As DataTable = DAL.DB.Select("DISTINCT " & DAL.Matricula.Columns.Fk_Aluno).From(DAL.Matricula.Schema).InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn).InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).Where(DAL.OfertaCurricular.Columns.Fk_Turma).In(38, 39, 40).ExecuteDataSet.Tables(0) 'Turmas do 12º

        'Agora trato este DataTable de Matrículas para Alunos existentes no DataTable
        'Habilitações temos que  ver pelo menos se já existe uma habilitação. se não existir acho que nem vale a pena mexer.
        Dim lh As List(Of DAL.HabilitacoesRecorrente) = (From p As DAL.HabilitacoesRecorrente In New DAL.HabilitacoesRecorrenteCollection().Where(DAL.HabilitacoesRecorrente.Columns.Fk_Curso, 20).Load() Select p).ToList
        ' These are all course-20 record ids, not only those of the students found above.
        Dim distincHabilitacoes As IEnumerable(Of Integer) = Lists.Distinct(Of DAL.HabilitacoesRecorrente)(lh, DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)
        Dim lhd As List(Of DAL.HabilitacoesRecorrenteDisciplina) = (From p As DAL.HabilitacoesRecorrenteDisciplina In DAL.DB.Select.From(DAL.HabilitacoesRecorrenteDisciplina.Schema).Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(distincHabilitacoes).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinaCollection)() Select p).ToList
        ' These ids drive the module query, which may need to be split into batches.
        Dim distincDisciplinas As List(Of Integer) = (From p As Integer In Lists.Distinct(Of DAL.HabilitacoesRecorrenteDisciplina)(lhd, DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas) Select p).ToList
        Dim lhdm As New List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo)
        If distincDisciplinas.Count > 1000 Then
            'Por alguma ultima vez, temos que fazer batches de carregamentos, pois o count está a puxar dos limites do SQL. 
            Dim z As Double = Math.Ceiling(distincDisciplinas.Count / 1000)
            For y As Double = 1 To z
                Dim t As Integer = 1000
                ' Shortens the last chunk once fewer than 1000 ids remain.
                If distincDisciplinas.Count < 1000 Then t = distincDisciplinas.Count
                Dim l As New List(Of Integer)
                l.AddRange(distincDisciplinas.Take(t))
                distincDisciplinas.RemoveRange(0, t)
                lhdm.AddRange((From p As DAL.HabilitacoesRecorrenteDisciplinasModulo In DAL.DB.Select.From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(l).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)() Select p).ToList)
            Next
        Else
            ' A list of exactly 1000 ids is loaded here in one query.
            lhdm = (From p As DAL.HabilitacoesRecorrenteDisciplinasModulo In DAL.DB.Select.From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(distincDisciplinas).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)() Select p).ToList
        End If

        For Each drm As DataRow In dtm.Rows
            Dim idAluno As Integer = drm(DAL.Matricula.Columns.Fk_Aluno)
            ' If a student has several course-20 records, the first one in load order is used.
            Dim ha As DAL.HabilitacoesRecorrente = (From ch As DAL.HabilitacoesRecorrente In lh.FindAll(Function(x) x.Fk_Aluno = idAluno) Select ch).FirstOrDefault
            If ha Is Nothing Then
                ' Students with no main record are left untouched.
                Continue For
            End If
            Dim hd = (From ch As DAL.HabilitacoesRecorrenteDisciplina In lhd.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = ha.Pk_HabilitacoesRecorrente) Select ch).ToList
            Dim distincHabilitacoesDisciplina As IEnumerable(Of Integer) = Lists.Distinct(Of DAL.HabilitacoesRecorrenteDisciplina)(hd, DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
            ' Gathers all modules of the main record's disciplines from the preloaded list, so the
            ' merge below compares against them without querying.
            Dim todosHDM = lhdm.FindAll(Function(x) distincHabilitacoesDisciplina.Contains(x.Fk_HabilitacoesRecorrenteDisciplinas))

            'Buscar tds as habilitações deste aluno excepto a ha
            Dim lhaes = DAL.DB.Select.From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).IsNotEqualTo(ha.Pk_HabilitacoesRecorrente).And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(3).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteCollection)()
            ' Each of these records is merged and then deleted.
            For Each hab As DAL.HabilitacoesRecorrente In lhaes
                'Buscar tds as disciplinas destas habiltações.
                Dim lhad As DAL.HabilitacoesRecorrenteDisciplinaCollection = New DAL.HabilitacoesRecorrenteDisciplinaCollection().Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, hab.Pk_HabilitacoesRecorrente).Load
                For Each hadd As DAL.HabilitacoesRecorrenteDisciplina In lhad
                    'Ter disciplinas, modulos das disciplinas
                    Dim modulosDisciplinaHab As DAL.HabilitacoesRecorrenteDisciplinasModuloCollection = DAL.DB.Select.From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).IsEqualTo(hadd.Pk_HabilitacoesRecorrenteDisciplinas).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)()
                    Dim idDisciplina As Integer = hadd.Fk_Disciplina
                    Dim idGrupoOpcao As Integer = hadd.Fk_GrupoOpcaoDisciplina
                    Dim idComponente As Integer = hadd.Fk_Componente
                    ' A discipline matches only when discipline, option group and component all
                    ' agree.
                    Dim hdOriginal As DAL.HabilitacoesRecorrenteDisciplina = hd.Find(Function(x) x.Fk_Disciplina = idDisciplina And x.Fk_GrupoOpcaoDisciplina = idGrupoOpcao And x.Fk_Componente = idComponente)
                    If hdOriginal Is Nothing Then
                        'Não exist uma disciplina nas habilitações do principal, vamos ver se existem módulos e psocilvelmente uma classificação final.
                        Dim dModulos As List(Of Double) = Lists.Distinct(Of DAL.HabilitacoesRecorrenteDisciplinasModulo, Double)(modulosDisciplinaHab, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota).ToList
                        ' The list is distinct, so removing 0 once drops every zero grade. For
                        ' example, grades {0, 12, 0} become {12}, a count of 1.
                        dModulos.Remove(0)
                        ' Copies the discipline to the main record only if it has a nonzero final
                        ' grade or at least one nonzero module grade.
                        If hadd.ClassificacaoFinal <> 0 Or dModulos.Count > 0 Then
                            Dim hDisciplina As New DAL.HabilitacoesRecorrenteDisciplina
                            hDisciplina.Fk_Componente = hadd.Fk_Componente
                            hDisciplina.Fk_Disciplina = hadd.Fk_Disciplina
                            hDisciplina.Fk_GrupoOpcaoDisciplina = hadd.Fk_GrupoOpcaoDisciplina
                            hDisciplina.Fk_HabilitacoesRecorrente = ha.Pk_HabilitacoesRecorrente
                            hDisciplina.NomeDisciplina = hadd.NomeDisciplina
                            hDisciplina.ClassificacaoFinal = hadd.ClassificacaoFinal
                            ' Saved before its modules so that its new key is available to them.
                            hDisciplina.Save()
                            ' Every module moves, including ungraded ones, and each original is
                            ' deleted after its copy is saved.
                            For Each mod1 As DAL.HabilitacoesRecorrenteDisciplinasModulo In modulosDisciplinaHab
                                Dim mc As New DAL.HabilitacoesRecorrenteDisciplinasModulo
                                mc.DataNota = mod1.DataNota
                                mc.Fk_HabilitacoesRecorrenteDisciplinas = hDisciplina.Pk_HabilitacoesRecorrenteDisciplinas
                                mc.Fk_Modulo = mod1.Fk_Modulo
                                mc.Fk_Situacao = mod1.Fk_Situacao
                                mc.Nota = mod1.Nota
                                mc.NotaEquivalencia = mod1.NotaEquivalencia
                                mc.ProvaRecuperacao = mod1.ProvaRecuperacao
                                mc.Save()
                                DAL.HabilitacoesRecorrenteDisciplinasModulo.Delete(mod1.Pk_HabilitacoesRecorrenteDisciplinasModulos)
                            Next
                        Else
                            ' Nothing graded: the modules go with the discipline.
                            For Each mod1 As DAL.HabilitacoesRecorrenteDisciplinasModulo In modulosDisciplinaHab
                                DAL.HabilitacoesRecorrenteDisciplinasModulo.Delete(mod1.Pk_HabilitacoesRecorrenteDisciplinasModulos)
                            Next
                        End If
                    Else
                        'Aqui percorrem-se os módulos de cada disciplina do Aluno que não é o inicial
                        'Módulo não está calssificado, apenas temos que ver se temos notas.
                        'Se nota do módulo for maior que a nota mariscada que se coloque a nova nota
                        Dim todosHM = todosHDM.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = hdOriginal.Pk_HabilitacoesRecorrenteDisciplinas)
                        For Each m As DAL.HabilitacoesRecorrenteDisciplinasModulo In modulosDisciplinaHab
                            Dim idModulo = m.Fk_Modulo
                            Dim mInicial = todosHM.Find(Function(x) x.Fk_Modulo = idModulo)
                            ' A higher grade replaces the main module's grade, date, equivalence
                            ' and situation, but not ProvaRecuperacao. For example, main 9 against
                            ' 14 becomes 14, while main 9 against 8 stays 9. Modules that the main
                            ' record lacks are not copied.
                            If Not mInicial Is Nothing AndAlso m.Nota > mInicial.Nota Then
                                mInicial.Nota = m.Nota
                                mInicial.DataNota = m.DataNota
                                mInicial.NotaEquivalencia = m.NotaEquivalencia
                                mInicial.Fk_Situacao = m.Fk_Situacao
                                mInicial.Save()
                            End If
                            ' The source module is deleted whether or not its grade was taken.
                            DAL.HabilitacoesRecorrenteDisciplinasModulo.Delete(m.Pk_HabilitacoesRecorrenteDisciplinasModulos)
                        Next

                        'E a classificação
                        If hadd.ClassificacaoFinal > hdOriginal.ClassificacaoFinal Then
                            hdOriginal.ClassificacaoFinal = hadd.ClassificacaoFinal
                            hdOriginal.Save()
                        End If
                    End If
                    ' Once its modules are handled, the source discipline is deleted on both
                    ' branches.
                    DAL.HabilitacoesRecorrenteDisciplina.Delete(hadd.Pk_HabilitacoesRecorrenteDisciplinas)
                Next
                'apagar a habilitação 
                DAL.HabilitacoesRecorrente.Delete(hab.Pk_HabilitacoesRecorrente)
            Next

        Next
    End Sub
End Class
End Namespace
