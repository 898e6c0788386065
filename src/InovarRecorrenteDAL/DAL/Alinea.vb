Namespace DAL
    ''' <summary>A grading code shown instead of a grade (table C_Alineas).</summary>
    Public Class Alinea
        Inherits ActiveRecord(Of Alinea)

        ''' <summary>
        ''' Alinea declares no Columns class and no TableColumn fields, so callers build queries
        ''' with literal strings that match those in the accessors below.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_Alineas", "PK_Alineas", "Recorrente")

        ''' <summary>
        ''' Alinea has only a parameterless constructor, unlike Curso or Disciplina.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Pk_Alineas As Integer
            Get
                ' Each accessor hands a literal column name to the base class; the property's own
                ' name plays no part in the mapping, so renaming a property leaves the column
                ' untouched.
                Return GetColumnValue(Of Integer)("PK_Alineas")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Alineas", value)
            End Set
        End Property

        Public Property Sigla As String
            Get
                Return GetColumnValue(Of String)("Sigla")
            End Get
            Set(value As String)
                SetColumnValue("Sigla", value)
            End Set
        End Property

        Public Property Descricao As String
            Get
                Return GetColumnValue(Of String)("Descricao")
            End Get
            Set(value As String)
                SetColumnValue("Descricao", value)
            End Set
        End Property
    End Class

    Public Class AlineaCollection
        Inherits ActiveList(Of Alinea, AlineaCollection)
    End Class
End Namespace
