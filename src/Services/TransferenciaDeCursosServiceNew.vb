Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' The one-off course transfer that follows the import of the old enrolment grades into
''' qualification records (RecuperacaoHabilitacoesServiceNew.CallStuff).
''' </summary>
Public Class TransferenciaDeCursosServiceNew

    ''' <summary>
    ''' The import creates each record under the course of the student's enrolment, which may be a
    ''' course that is not official. Every such record is moved, with its subjects and modules, to
    ''' the official course (CursoOficial set) with the same internal code: the course under which
    ''' the enrolment menu and the list of curricula look for a student's record. A record stays
    ''' where it is when its course has no official counterpart, or when the student already has a
    ''' record under that official course.
    ''' </summary>
    Sub TransitaCursos()
        Dim srvCurso As New CursoServiceNew
        Dim lHabs As List(Of HabilitacoesRecorrente) = (New HabilitacoesRecorrenteCollection).Load.GetList

        For Each h In lHabs
            Dim curso As New Curso(h.Fk_Curso)
            If curso.IsNew Then Continue For
            Dim oficial As Curso = srvCurso.DaCursoOficial(curso.CodigoInterno)
            If oficial Is Nothing OrElse oficial.Pk_Curso = curso.Pk_Curso Then Continue For

            Dim idAluno As Integer = h.Fk_Aluno
            If lHabs.Exists(Function(x) x.Fk_Aluno = idAluno And x.Fk_Curso = oficial.Pk_Curso) Then Continue For

            h.Fk_Curso = oficial.Pk_Curso
            h.NomeCurso = oficial.Nome
            h.Save()
        Next
    End Sub

End Class
End Namespace
