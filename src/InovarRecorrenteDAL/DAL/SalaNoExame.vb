Namespace DAL
    ''' <summary>A room used by a recovery exam (table M_SalaNoExame).</summary>
    Public Class SalaNoExame
        Inherits ActiveRecord(Of SalaNoExame)

        ''' <summary>
        ''' Names table M_SalaNoExame with primary key PK_SalaNoExame. The class offers only a
        ''' parameterless constructor.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_SalaNoExame", "PK_SalaNoExame", "Recorrente")

        ''' <summary>
        ''' Lists FK_ExameRecuperacao and FK_SalaParaExame. The first has no property here and is
        ''' reached by name through the base class.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_ExameRecuperacao As String = "FK_ExameRecuperacao"
            Public Shared Fk_SalaParaExame As String = "FK_SalaParaExame"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Points at a row of C_SalaParaExame, whose key property is Pk_SalaParaExame.
        ''' </summary>
        Public Property Fk_SalaParaExame As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_SalaParaExame")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_SalaParaExame", value)
            End Set
        End Property

        ''' <summary>
        ''' An Integer read and written under the exact column name Lutacao, which is also absent
        ''' from Columns.
        ''' </summary>
        Public Property Lutacao As Integer
            Get
                Return GetColumnValue(Of Integer)("Lutacao")
            End Get
            Set(value As Integer)
                SetColumnValue("Lutacao", value)
            End Set
        End Property
    End Class

    Public Class SalaNoExameCollection
        Inherits ActiveList(Of SalaNoExame, SalaNoExameCollection)
    End Class
End Namespace
