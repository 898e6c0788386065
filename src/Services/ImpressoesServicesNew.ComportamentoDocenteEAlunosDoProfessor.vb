' Builds two printable report tables. The first lists behaviour notes recorded on students'
' enrolments, filtered by teacher and school year, by enrolment, or by class. It runs one of three
' grouped joins that go from enrolment through behaviour records, enrolment lines, shift offers,
' teacher-shift links, curricular offers and classes. It then loads all teacher names in one batch
' and reads each student's process number row by row. The second copies the student list returned
' by ProfessorService.DaListaAlunosProfessor into a table with fixed columns. Both tables are
' returned with all changes accepted.
Imports System.Data
Imports System.Data.OleDb
Imports InovarDal
Imports InovarDal.Lib
Imports InovarServices
Imports System.Web
Imports SubSonic
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DALDTOs
Namespace Services
Partial Public Class ImpressoesServicesNew


    ''' <summary>
    ''' Only the first nonzero id among IDProfessor, IDMatricula and IDTurma is used, in that order,
    ''' and AnoLectivo is applied only with IDProfessor. A caller must pass at least one nonzero id,
    ''' because the code below reads dsCursos.Tables(0), and no table exists unless a query has run.
    ''' </summary>
    Public Function ImprimirComportamentoDocente(ByVal IDProfessor As Integer, ByVal AnoLectivo As Integer, ByVal IDMatricula As Integer, ByVal IDTurma As Integer) As DataTable
        Dim dtComportmentoDocente As New DataTable
        dtComportmentoDocente.Columns.Add("Docente", GetType(String))
        dtComportmentoDocente.Columns.Add("Data", GetType(Date))
        dtComportmentoDocente.Columns.Add("Turma", GetType(String))
        dtComportmentoDocente.Columns.Add("NumAluno", GetType(Integer))
        dtComportmentoDocente.Columns.Add("TextoComportamento", GetType(String))
        dtComportmentoDocente.AcceptChanges()
        Dim dsCursos As DataSet = New DataSet
        If IDProfessor <> 0 Then

            ' Every selected column is grouped, so the grouping works as a distinct. A behaviour
            ' record that the joins repeat, once per enrolment line or shift, collapses to one row
            ' per teacher linked through ProfessorTurno. The teacher shown in the report therefore
            ' comes from the shift assignment, aliased FK_Professor.
            dsCursos = DAL.DB.Select(New Aggregate(DAL.Matricula.Fk_AlunoColumn, "FK_Aluno", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.DataColumn, "Data", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.ComportamentoColumn, "Comportamento", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.Fk_AnoColumn, "FK_Ano", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.ProfessorTurno.Fk_ProfessorColumn, "FK_Professor", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.AnoLectivoColumn, AggregateFunction.GroupBy)).From(DAL.Matricula.Schema).InnerJoin(DAL.MatriculaComportamentoAluno.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                        .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                        .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                                        .InnerJoin(DAL.ProfessorTurno.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
         .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
          .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                                         .Where(DAL.ProfessorTurno.Columns.Fk_Professor). _
                                       IsEqualTo(IDProfessor).And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).ExecuteDataSet
        ElseIf IDMatricula <> 0 Then
            ' Filters by the enrolment's primary key with no year filter, so behaviour records for
            ' that enrolment are returned across all shifts and teachers reached by the joins.
            dsCursos = DAL.DB.Select(New Aggregate(DAL.Matricula.Fk_AlunoColumn, "FK_Aluno", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.DataColumn, "Data", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.ComportamentoColumn, "Comportamento", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.Fk_AnoColumn, "FK_Ano", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Matricula.Pk_MatriculaColumn, AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.ProfessorTurno.Fk_ProfessorColumn, "FK_Professor", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.Fk_ProfessorColumn, AggregateFunction.GroupBy)).From(DAL.Matricula.Schema).InnerJoin(DAL.MatriculaComportamentoAluno.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                    .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                    .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                                        .InnerJoin(DAL.ProfessorTurno.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
         .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
          .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn).Where(DAL.Matricula.Columns.Pk_Matricula).IsEqualTo(IDMatricula).ExecuteDataSet
        ElseIf IDTurma <> 0 Then
            ' Filters by the class's primary key. Students are reached through offers of that
            ' class, so only enrolment lines on shifts of this class contribute rows.
            dsCursos = DAL.DB.Select(New Aggregate(DAL.Matricula.Fk_AlunoColumn, "FK_Aluno", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.DataColumn, "Data", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.ComportamentoColumn, "Comportamento", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.Fk_AnoColumn, "FK_Ano", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.Turma.Pk_TurmaColumn, AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.ProfessorTurno.Fk_ProfessorColumn, "FK_Professor", AggregateFunction.GroupBy), _
                                     New Aggregate(DAL.MatriculaComportamentoAluno.Fk_ProfessorColumn, AggregateFunction.GroupBy)).From(DAL.Matricula.Schema).InnerJoin(DAL.MatriculaComportamentoAluno.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                   .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                                    .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                                        .InnerJoin(DAL.ProfessorTurno.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
         .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
          .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn).Where(DAL.Turma.Columns.Pk_Turma).IsEqualTo(IDTurma).ExecuteDataSet
        End If
        ' The teacher ids from the query result are gathered and passed in one IN filter. Teachers
        ' load in a single query instead of one per row.
        Dim IDProfessores = DataTables.Distinct(dsCursos.Tables(0), "Fk_Professor")
        Dim ListaProfessores = New ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, IDProfessores).Load.GetList()
        For Each rProfessor As DataRow In dsCursos.Tables(0).Rows
            ' A student object is built for each row only to read its process number, which fills
            ' the NumAluno column.
            Dim Aluno As IdentAluno = New IdentAluno(CInt(rProfessor.Item("FK_Aluno")))
            Dim desigTurma As String = ""
            ' Only three year levels produce a label. For example, FK_Ano equal to
            ' Nivel_ID_Mais_11 with NomeTurma "B" gives "2(11) B". Any other FK_Ano leaves
            ' desigTurma as "", so the Turma column is empty for that row.
            Select Case CInt(rProfessor.Item("FK_Ano"))
                Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                    desigTurma = "1(10) " & CStr(rProfessor.Item("NomeTurma"))
                Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                    desigTurma = "2(11) " & CStr(rProfessor.Item("NomeTurma"))
                Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                    desigTurma = "3(12) " & CStr(rProfessor.Item("NomeTurma"))
            End Select
            ' Reads the teacher id with 0 as the fallback value. The search below then fails to
            ' match it unless a teacher has key 0.
            Dim idProf As Integer = DataRows.Try(rProfessor, "Fk_Professor", 0)
            Dim Prof = ListaProfessores.Find(Function(p) p.Pk_Professor = idProf)
            ' Rows whose teacher was not found in the loaded list are dropped from the report.
            ' They do not appear with an empty name.
            If Prof Is Nothing Then
                Continue For
            End If

            ' Values must follow the column order set above: Docente, Data, Turma, NumAluno,
            ' TextoComportamento. Rows.Add matches them by position, not by name.
            dtComportmentoDocente.Rows.Add(Prof.Nome, rProfessor.Item("Data"), _
                                           desigTurma, Aluno.NumeroProcesso, rProfessor.Item("Comportamento"))

        Next
        ' Marks every added row as unchanged, so the caller receives a table with no pending
        ' changes.
        dtComportmentoDocente.AcceptChanges()

        Return dtComportmentoDocente
    End Function

    ''' <summary>
    ''' Builds the student list for a teacher's class, discipline, shift offer and period. All
    ''' filtering is done by ProfessorService.DaListaAlunosProfessor, which receives the five ids in
    ''' the order shown below, not in the parameter order of this method.
    ''' </summary>
    Public Function ImprimirMapa065(ByVal IDTurma As Integer, ByVal IDProfessor As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal periodo As Integer) As DataTable
        Dim dtMapa72 As New DataTable
        dtMapa72.Columns.Add("NumMatricula", GetType(Integer))
        dtMapa72.Columns.Add("NumProcesso", GetType(Integer))
        dtMapa72.Columns.Add("NomeAluno", GetType(String))
        dtMapa72.Columns.Add("Turno", GetType(Integer))
        dtMapa72.AcceptChanges()

        Dim _ProfessorService As New ProfessorService
        Dim listaAlunos As List(Of DTOAlunosDaDisciplinaDoProfessor)
        ' Each DTO in the returned list becomes one table row, in the order the service returns
        ' them. No sorting or deduplication happens here.
        listaAlunos = _ProfessorService.DaListaAlunosProfessor(IDProfessor, IDTurma, IDDisciplina, IDOfertaTurno, periodo)

        For Each aluno As DTOAlunosDaDisciplinaDoProfessor In listaAlunos
            ' Values are placed by position: NumOrdem goes into NumMatricula, Processo into
            ' NumProcesso, and Numero_Turno into Turno. All three columns are typed Integer, so
            ' Rows.Add must convert each value to Integer or it raises an error.
            dtMapa72.Rows.Add(aluno.NumOrdem, aluno.Processo, aluno.NomeAluno, aluno.Numero_Turno)
            ' Accepting changes after each row leaves the same final state as accepting once after
            ' the loop. Each row is Unchanged when the table is returned.
            dtMapa72.AcceptChanges()
        Next
        Return dtMapa72

    End Function

End Class
End Namespace
