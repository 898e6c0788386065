Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data
Imports RecorrenteService.DALDTOs

Namespace Services
''' <summary>
''' What a teacher teaches and to whom.
''' </summary>
Public Class ProfessorService

    ''' <summary>
    ''' The students a teacher has in one subject of a class: one entry per student and shift, for
    ''' every enrolment line in a shift (OfertaTurno) of the subject's offering in the class that the
    ''' teacher is assigned to (ProfessorTurno). An idOfertaTurno of 0 takes every such shift,
    ''' otherwise only that one. Ordered by the class order number, then by name. Enrolment lines
    ''' carry no period, so the list is the same for every periodo. A student without an identity
    ''' row gets an empty name and process number 0.
    ''' </summary>
    Function DaListaAlunosProfessor(idProfessor As Integer, idTurma As Integer, idDisciplina As Integer, idOfertaTurno As Integer, periodo As Integer) As List(Of DTOAlunosDaDisciplinaDoProfessor)
        Dim q = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, OfertaTurno.Columns.Numero).From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(idProfessor) _
            .And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(idDisciplina)
        If idOfertaTurno <> 0 Then q.And(OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(idOfertaTurno)
        Dim dt As DataTable = q.ExecuteDataSet.Tables(0)

        Dim idsAlunos As List(Of Integer) = dt.Distinct(Matricula.Columns.Fk_Aluno)
        Dim alunos As List(Of DALIDENT.IdentAluno) = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idsAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList

        Dim lista As New List(Of DTOAlunosDaDisciplinaDoProfessor)
        For Each dr As DataRow In dt.Rows
            Dim idAluno As Integer = dr.Try(Matricula.Columns.Fk_Aluno, 0)
            Dim ident As DALIDENT.IdentAluno = alunos.Find(Function(x) x.Pk_IdentAluno = idAluno)
            lista.Add(New DTOAlunosDaDisciplinaDoProfessor With {.NumOrdem = dr.Try(Matricula.Columns.NumeroOrdemTurma, 0),
                                                                .Processo = If(ident Is Nothing, 0, ident.NumeroProcesso),
                                                                .NomeAluno = If(ident Is Nothing, "", ident.Nome),
                                                                .Numero_Turno = dr.Try(OfertaTurno.Columns.Numero, 0)})
        Next
        Return lista.OrderBy(Function(a) a.NumOrdem).ThenBy(Function(a) a.NomeAluno, StringComparer.CurrentCulture).ToList
    End Function

End Class
End Namespace
