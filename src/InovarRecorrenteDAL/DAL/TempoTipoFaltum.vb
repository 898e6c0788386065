Namespace DAL
    ''' <summary>A lesson period of an absence day with its absence type (table M_TempoTipoFalta).</summary>
    Public Class TempoTipoFaltum
        Inherits ActiveRecord(Of TempoTipoFaltum)

        ''' <summary>
        ''' Names table M_TempoTipoFalta, keyed by PK_TempoTipoFalta. The class is spelled
        ''' TempoTipoFaltum, but the table is spelled Falta.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_TempoTipoFalta", "PK_TempoTipoFalta", "Recorrente")

        ''' <summary>
        ''' Column objects from Schema. Schema must stay declared above because shared fields
        ''' initialize in order.
        ''' </summary>
        Public Shared ReadOnly Fk_LinhaMatriculaFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatriculaFalta")
        Public Shared ReadOnly Fk_TipoFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_TipoFalta")

        ''' <summary>
        ''' Four names for queries. FK_TipoFalta links to C_TipoFalta, and Tempo has no property, so
        ''' it is reached by name only.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_TempoTipoFalta As String = "PK_TempoTipoFalta"
            Public Shared Fk_LinhaMatriculaFalta As String = "FK_LinhaMatriculaFalta"
            Public Shared Fk_TipoFalta As String = "FK_TipoFalta"
            Public Shared Tempo As String = "Tempo"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class TempoTipoFaltumCollection
        Inherits ActiveList(Of TempoTipoFaltum, TempoTipoFaltumCollection)
    End Class
End Namespace
