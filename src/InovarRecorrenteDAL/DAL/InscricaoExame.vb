Namespace DAL
    ''' <summary>A student's registration for a recovery exam (table M_InscricaoExame).</summary>
    Public Class InscricaoExame
        Inherits ActiveRecord(Of InscricaoExame)

        ''' <summary>
        ''' Describes table M_InscricaoExame, keyed by PK_InscricaoExame. That key has no property
        ''' and no keyed constructor in this class.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_InscricaoExame", "PK_InscricaoExame", "Recorrente")

        ''' <summary>
        ''' Names FK_ExameRecuperacao and AdmitidoExameOral, which have no property. FK_Aluno is the
        ''' only entry that also has one.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_ExameRecuperacao As String = "FK_ExameRecuperacao"
            Public Shared Fk_Aluno As String = "FK_Aluno"
            Public Shared AdmitidoExameOral As String = "AdmitidoExameOral"
        End Class

        ''' <summary>
        ''' The only constructor, so every instance starts without a key.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Fk_Aluno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Aluno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Aluno", value)
            End Set
        End Property

        ''' <summary>
        ''' Nota, NotaOral and NotaEscrita are three independent Double columns. Nothing here
        ''' computes Nota from the other two.
        ''' </summary>
        Public Property Nota As Double
            Get
                Return GetColumnValue(Of Double)("Nota")
            End Get
            Set(value As Double)
                SetColumnValue("Nota", value)
            End Set
        End Property

        Public Property NotaOral As Double
            Get
                Return GetColumnValue(Of Double)("NotaOral")
            End Get
            Set(value As Double)
                SetColumnValue("NotaOral", value)
            End Set
        End Property

        Public Property NotaEscrita As Double
            Get
                Return GetColumnValue(Of Double)("NotaEscrita")
            End Get
            Set(value As Double)
                SetColumnValue("NotaEscrita", value)
            End Set
        End Property

        ''' <summary>
        ''' Faltou is a Boolean column stored apart from the grades. The class does not clear or
        ''' check the grades when it is set.
        ''' </summary>
        Public Property Faltou As Boolean
            Get
                Return GetColumnValue(Of Boolean)("Faltou")
            End Get
            Set(value As Boolean)
                SetColumnValue("Faltou", value)
            End Set
        End Property

        Public Property DataAvaliacao As Date
            Get
                Return GetColumnValue(Of Date)("DataAvaliacao")
            End Get
            Set(value As Date)
                SetColumnValue("DataAvaliacao", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of exam registrations that declares nothing beyond its ActiveList type
    ''' arguments.
    ''' </summary>
    Public Class InscricaoExameCollection
        Inherits ActiveList(Of InscricaoExame, InscricaoExameCollection)
    End Class
End Namespace
