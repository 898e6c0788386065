Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data

Namespace Services
''' <summary>
''' A student's enrolments.
''' </summary>
Public Class MatriculaService

    ''' <summary>
    ''' The key of the student's enrolment that has a line in an offering of the class, or 0 when
    ''' there is none. With several such enrolments the one with the lowest key is taken.
    ''' </summary>
    Function DaIDMatriculaAluno(idAluno As Integer, idTurma As Integer) As Integer
        Dim dt As DataTable = DB.Select(Matricula.Columns.Pk_Matricula).From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .And(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
            .OrderAsc(Matricula.Columns.Pk_Matricula).ExecuteDataSet.Tables(0)
        Return dt.FirstCell(0)
    End Function

End Class
End Namespace
