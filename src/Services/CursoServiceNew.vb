Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' Finds courses: the course a class is taught under and the official course of an internal code.
''' </summary>
Public Class CursoServiceNew

    ''' <summary>
    ''' The course whose curriculum the class's offerings come from (the first one found when they
    ''' come from several), or Nothing when the class has no offering.
    ''' </summary>
    Function DaCursoDaTurma(idTurma As Integer) As Curso
        Return DB.Select(Curso.Columns.Pk_Curso, Curso.Columns.Nome, Curso.Columns.CodigoInterno, Curso.Columns.CursoOficial).From(Curso.Schema) _
            .InnerJoin(MatrizCurricular.Fk_CursoColumn, Curso.Pk_CursoColumn) _
            .InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .OrderAsc(OfertaCurricular.Columns.Pk_OfertaCurricular).ExecuteSingle(Of Curso)()
    End Function

    ''' <summary>
    ''' The official course (CursoOficial set) with this internal code, or Nothing when there is
    ''' none.
    ''' </summary>
    Function DaCursoOficial(codigoInterno As Integer) As Curso
        Return DB.Select().From(Curso.Schema).Where(Curso.Columns.CodigoInterno).IsEqualTo(codigoInterno) _
            .And(Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of Curso)()
    End Function

End Class
End Namespace
