Namespace DAL
    ''' <summary>An absence type (table C_TipoFalta).</summary>
    Public Class TipoFaltum
        Inherits ActiveRecord(Of TipoFaltum)

        ''' <summary>
        ''' Names table C_TipoFalta, keyed by PK_TipoFalta, the column that TempoTipoFaltum rows
        ''' store in FK_TipoFalta.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_TipoFalta", "PK_TipoFalta", "Recorrente")

        ''' <summary>
        ''' Depends on Schema being initialized first, which textual order guarantees.
        ''' </summary>
        Public Shared ReadOnly Pk_TipoFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_TipoFalta")

        Public NotInheritable Class Columns
            Public Shared Letra As String = "Letra"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class TipoFaltumCollection
        Inherits ActiveList(Of TipoFaltum, TipoFaltumCollection)
    End Class
End Namespace
