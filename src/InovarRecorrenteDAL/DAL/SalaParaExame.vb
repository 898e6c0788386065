Namespace DAL
    ''' <summary>A room available for exams; ToString gives its designation (table C_SalaParaExame).</summary>
    Public Class SalaParaExame
        Inherits ActiveRecord(Of SalaParaExame)

        ''' <summary>
        ''' Names table C_SalaParaExame with primary key PK_SalaParaExame.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_SalaParaExame", "PK_SalaParaExame", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Only the key column is listed. It is the value stored in FK_SalaParaExame by
            ''' SalaNoExame rows.
            ''' </summary>
            Public Shared Pk_SalaParaExame As String = "PK_SalaParaExame"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads and writes the same PK_SalaParaExame column that Schema declares as the key.
        ''' </summary>
        Public Property Pk_SalaParaExame As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_SalaParaExame")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_SalaParaExame", value)
            End Set
        End Property
    End Class

    Public Class SalaParaExameCollection
        Inherits ActiveList(Of SalaParaExame, SalaParaExameCollection)
    End Class
End Namespace
