Namespace DAL
    ''' <summary>The name of a school year level (table C_NomeAnoEscolar).</summary>
    Public Class NomeAnoEscolar
        Inherits ActiveRecord(Of NomeAnoEscolar)

        Public Shared ReadOnly Schema As New TableSchema.Table("C_NomeAnoEscolar", "PK_NomeAnoEscolar", "Recorrente")

        ''' <summary>
        ''' Built from Schema, so Schema must stay declared above this line. Shared fields
        ''' initialize in textual order, and moving this above Schema would call GetColumn on
        ''' Nothing during type initialization.
        ''' </summary>
        Public Shared ReadOnly Pk_NomeAnoEscolarColumn As TableSchema.TableColumn = Schema.GetColumn("PK_NomeAnoEscolar")

        Public NotInheritable Class Columns
            Public Shared Designacao As String = "Designacao"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class NomeAnoEscolarCollection
        Inherits ActiveList(Of NomeAnoEscolar, NomeAnoEscolarCollection)
    End Class
End Namespace
