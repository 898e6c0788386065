Namespace DAL
    ''' <summary>An absence day of an enrolment line (table M_LinhaMatriculaFalta).</summary>
    Public Class LinhaMatriculaFaltum
        Inherits ActiveRecord(Of LinhaMatriculaFaltum)

        ''' <summary>
        ''' The table is M_LinhaMatriculaFalta, while the class is LinhaMatriculaFaltum, so search
        ''' by the table name when tracing these rows.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_LinhaMatriculaFalta", "PK_LinhaMatriculaFalta", "Recorrente")

        Public Shared ReadOnly Fk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatricula")
        Public Shared ReadOnly Pk_LinhaMatriculaFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_LinhaMatriculaFalta")

        ''' <summary>
        ''' DataFalta has neither a property nor a TableColumn field, so this string is the only way
        ''' to name it.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_LinhaMatriculaFalta As String = "PK_LinhaMatriculaFalta"
            Public Shared Fk_LinhaMatricula As String = "FK_LinhaMatricula"
            Public Shared DataFalta As String = "DataFalta"
        End Class

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' A typed list of absence rows that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class LinhaMatriculaFaltumCollection
        Inherits ActiveList(Of LinhaMatriculaFaltum, LinhaMatriculaFaltumCollection)
    End Class
End Namespace
