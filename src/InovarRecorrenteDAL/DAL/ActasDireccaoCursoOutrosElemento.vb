Namespace DAL
    ''' <summary>Another attendee of a course-direction meeting (table M_ActasDireccaoCursoOutrosElementos).</summary>
    Public Class ActasDireccaoCursoOutrosElemento
        Inherits ActiveRecord(Of ActasDireccaoCursoOutrosElemento)

        ''' <summary>
        ''' The table and key names both end in the plural "Elementos"; only these strings, not the
        ''' class name, decide what is queried.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_ActasDireccaoCursoOutrosElementos", "PK_ActaDireccaoCursoOutrosElementos", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' The agenda-point records use the same FK_ActaDireccaoCurso name, so both child
            ''' tables are selected by the same column name.
            ''' </summary>
            Public Shared Fk_ActaDireccaoCurso As String = "FK_ActaDireccaoCurso"
            ''' <summary>
            ''' "Disciplina" here names a column of this table; nothing in this code links it to the
            ''' Disciplina class in the same namespace.
            ''' </summary>
            Public Shared Disciplina As String = "Disciplina"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class ActasDireccaoCursoOutrosElementoCollection
        Inherits ActiveList(Of ActasDireccaoCursoOutrosElemento, ActasDireccaoCursoOutrosElementoCollection)
    End Class
End Namespace
