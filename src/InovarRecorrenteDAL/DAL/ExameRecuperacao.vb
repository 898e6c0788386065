Namespace DAL
    ''' <summary>A recovery exam of a season (table M_ExameRecuperacao).</summary>
    Public Class ExameRecuperacao
        Inherits ActiveRecord(Of ExameRecuperacao)

        ''' <summary>
        ''' Recovery exams live in M_ExameRecuperacao, keyed on PK_ExameRecuperacao.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_ExameRecuperacao", "PK_ExameRecuperacao", "Recorrente")

        ''' <summary>
        ''' Of these five names only SujeitoExameOral has a typed property; the three FK_ columns
        ''' and IDsModulos are reached only through these strings.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_EpocaRecuperacao As String = "FK_EpocaRecuperacao"
            Public Shared Fk_Disciplina As String = "FK_Disciplina"
            ''' <summary>
            ''' IDsModulos is a single text column, and its internal layout is not defined in this
            ''' class.
            ''' </summary>
            Public Shared IDsModulos As String = "IDsModulos"
            Public Shared Fk_GrupoOpcaoDisciplinar As String = "FK_GrupoOpcaoDisciplinar"
            Public Shared SujeitoExameOral As String = "SujeitoExameOral"
        End Class

        Public Sub New()
        End Sub

        Public Property Pk_ExameRecuperacao As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_ExameRecuperacao")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_ExameRecuperacao", value)
            End Set
        End Property

        ''' <summary>
        ''' "SujeitoExameOral" appears both in Columns and in this accessor, so renaming it requires
        ''' changing both.
        ''' </summary>
        Public Property SujeitoExameOral As Boolean
            Get
                Return GetColumnValue(Of Boolean)("SujeitoExameOral")
            End Get
            Set(value As Boolean)
                SetColumnValue("SujeitoExameOral", value)
            End Set
        End Property

        ''' <summary>
        ''' SalaExOral has a typed property but no entry in Columns, so queries on it need the
        ''' literal string.
        ''' </summary>
        Public Property SalaExOral As String
            Get
                Return GetColumnValue(Of String)("SalaExOral")
            End Get
            Set(value As String)
                SetColumnValue("SalaExOral", value)
            End Set
        End Property
    End Class

    Public Class ExameRecuperacaoCollection
        Inherits ActiveList(Of ExameRecuperacao, ExameRecuperacaoCollection)
    End Class
End Namespace
