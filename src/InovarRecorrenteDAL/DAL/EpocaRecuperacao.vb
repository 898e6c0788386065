Namespace DAL
    ''' <summary>A recovery exam season (table M_EpocaRecuperacao).</summary>
    Public Class EpocaRecuperacao
        Inherits ActiveRecord(Of EpocaRecuperacao)

        ''' <summary>
        ''' Only the table and key are declared, with no typed properties or column names, so every
        ''' column is reached through the base by a literal string.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_EpocaRecuperacao", "PK_EpocaRecuperacao", "Recorrente")

        Public Sub New()
        End Sub
    End Class

    Public Class EpocaRecuperacaoCollection
        Inherits ActiveList(Of EpocaRecuperacao, EpocaRecuperacaoCollection)
    End Class
End Namespace
