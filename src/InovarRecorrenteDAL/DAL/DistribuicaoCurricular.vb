Namespace DAL
    ''' <summary>A school year over which a curriculum subject is distributed (table C_DistribuicaoCurricular).</summary>
    Public Class DistribuicaoCurricular
        Inherits ActiveRecord(Of DistribuicaoCurricular)

        ''' <summary>
        ''' Each row names a C_DistribuicaoCurricular entry, keyed on PK_DistribuicaoCurricular.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_DistribuicaoCurricular", "PK_DistribuicaoCurricular", "Recorrente")

        ''' <summary>
        ''' Must stay below Schema, because shared initialisers run in declaration order.
        ''' </summary>
        Public Shared ReadOnly Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")

        ''' <summary>
        ''' Columns names the key and Ano, but neither has a typed property; only
        ''' FK_MatrizCurricular does.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_DistribuicaoCurricular As String = "PK_DistribuicaoCurricular"
            Public Shared Fk_MatrizCurricular As String = "FK_MatrizCurricular"
            Public Shared Ano As String = "Ano"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' This is the class's only typed property, so every other column is reached by its literal
        ''' name.
        ''' </summary>
        Public Property Fk_MatrizCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_MatrizCurricular", value)
            End Set
        End Property
    End Class

    Public Class DistribuicaoCurricularCollection
        Inherits ActiveList(Of DistribuicaoCurricular, DistribuicaoCurricularCollection)
    End Class
End Namespace
