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

    ''' <summary>
    ''' Brings the enrolment lines into the student's qualification record: the record's subject of
    ''' each line (same subject and option group) takes the line's final grade when it has one, and
    ''' its modules of the class's year take the line's situation and the grades the line holds for
    ''' them. A line whose subject is not in the record is skipped.
    ''' </summary>
    Sub ActualizaHabilitacoes(idAluno As Integer, idHabilitacao As Integer, disciplinas As List(Of DALDTOs.DTODisciplinasMatriculaNew), anoTurma As Integer, user As String)
        Dim hab As New HabilitacoesRecorrente(idHabilitacao)
        Dim lDisciplinas = New HabilitacoesRecorrenteDisciplinaCollection().Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHabilitacao).Load.GetList
        For Each d In disciplinas
            Dim hd = lDisciplinas.Find(Function(x) x.Fk_Disciplina = d.PK_Disciplina And x.Fk_GrupoOpcaoDisciplina = d.FK_GrupoOpcaoDisciplinar)
            If hd Is Nothing Then Continue For
            If d.ClassificacaoFinal <> 0 Then
                hd.ClassificacaoFinal = d.ClassificacaoFinal
                hd.Save(user)
            End If
            Dim lModulosAno = New TurmaService().DaListaModulosParaAnoMatricula(d.PK_Disciplina, d.FK_GrupoOpcaoDisciplinar, hab.Fk_Curso, anoTurma)
            Dim lNotas = New LinhaMatriculaModuloCollection().Where(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula, d.FK_LinhaMatricula).Load.GetList
            For Each m In New HabilitacoesRecorrenteDisciplinasModuloCollection().Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, hd.Pk_HabilitacoesRecorrenteDisciplinas).Load.GetList
                If Not lModulosAno.Contains(m.Fk_Modulo) Then Continue For
                m.Fk_Situacao = d.FK_Situacao
                Dim nota = lNotas.Find(Function(x) x.Fk_Modulo = m.Fk_Modulo)
                If nota IsNot Nothing AndAlso nota.Nota <> 0 Then
                    m.Nota = nota.Nota
                    m.DataNota = nota.Data
                End If
                m.Save(user)
            Next
        Next
    End Sub

End Class
End Namespace
