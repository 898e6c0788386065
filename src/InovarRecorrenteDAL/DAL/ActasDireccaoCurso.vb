Namespace DAL
    ''' <summary>A course-direction meeting minute (table M_ActasDireccaoCurso).</summary>
    Public Class ActasDireccaoCurso
        Inherits ActiveRecord(Of ActasDireccaoCurso)

        ''' <summary>
        ''' Maps the class to table M_ActasDireccaoCurso with PK_ActaDireccaoCurso as its key; being
        ''' Shared ReadOnly, a single schema object serves every instance.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_ActasDireccaoCurso", "PK_ActaDireccaoCurso", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' The field is spelled Pk_, but its value keeps the column's real spelling PK_, and
            ''' queries must use that value.
            ''' </summary>
            Public Shared Pk_ActaDireccaoCurso As String = "PK_ActaDireccaoCurso"
            Public Shared Acta As String = "Acta"
        End Class

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' The list passes its own type as the second argument, so the generic base can refer to this
    ''' concrete collection.
    ''' </summary>
    Public Class ActasDireccaoCursoCollection
        Inherits ActiveList(Of ActasDireccaoCurso, ActasDireccaoCursoCollection)
    End Class
End Namespace
