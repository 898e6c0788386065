Namespace DAL
    ''' <summary>An agenda point of a course-direction minute (table M_ActasDireccaoCursoOrdemTrabalhos).</summary>
    Public Class ActasDireccaoCursoOrdemTrabalho
        Inherits ActiveRecord(Of ActasDireccaoCursoOrdemTrabalho)

        ''' <summary>
        ''' The key column ends in the plural "Trabalhos" although the class name is singular, so
        ''' copy the string rather than deriving it from the class name.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_ActasDireccaoCursoOrdemTrabalhos", "PK_ActaDireccaoCursoOrdemTrabalhos", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' FK_ActaDireccaoCurso matches, by name, the key of ActasDireccaoCurso; with no typed
            ''' property on this record, it is read and filtered only through this string.
            ''' </summary>
            Public Shared Fk_ActaDireccaoCurso As String = "FK_ActaDireccaoCurso"
            Public Shared Pk_ActaDireccaoCursoOrdemTrabalhos As String = "PK_ActaDireccaoCursoOrdemTrabalhos"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class ActasDireccaoCursoOrdemTrabalhoCollection
        Inherits ActiveList(Of ActasDireccaoCursoOrdemTrabalho, ActasDireccaoCursoOrdemTrabalhoCollection)
    End Class
End Namespace
