Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data

Namespace Services
''' <summary>
''' Students' absences as recorded on their enrolment lines.
''' </summary>
Public Class FaltasService

    ''' <summary>
    ''' Keys of the students (Matricula.Fk_Aluno) with an absence of any type on that date in that
    ''' lesson period, on an enrolment line of one of the given shift offerings. The period is given
    ''' by its AnoLectivoTempoLectivo key; absences record its period number (Tempo). Each student
    ''' is listed once, in key order.
    ''' </summary>
    Function DaListaPKAlunosFaltaramDiaTempoLectivoDisciplina(data As Date, idAnoLectivoTempoLectivo As Integer, ofertasTurno As List(Of Integer)) As List(Of Integer)
        Dim tempoLectivo As New AnoLectivoTempoLectivo(idAnoLectivoTempoLectivo)

        Dim dt As DataTable = DB.Select(Matricula.Columns.Fk_Aluno).From(LinhaMatriculaFaltum.Schema) _
            .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
            .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
            .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
            .Where(LinhaMatriculaFaltum.Columns.DataFalta).IsEqualTo(data.Date) _
            .And(TempoTipoFaltum.Columns.Tempo).IsEqualTo(tempoLectivo.Tempo) _
            .And(LinhaMatricula.Columns.Fk_OfertaTurno).In(ofertasTurno) _
            .OrderAsc(Matricula.Columns.Fk_Aluno).ExecuteDataSet.Tables(0)

        Return dt.Distinct(Matricula.Columns.Fk_Aluno)
    End Function

End Class
End Namespace
