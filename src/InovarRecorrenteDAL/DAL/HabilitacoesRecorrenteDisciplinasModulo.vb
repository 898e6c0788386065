Namespace DAL
    ''' <summary>A module of a qualification subject (table M_HabilitacoesRecorrenteDisciplinasModulos).</summary>
    Public Class HabilitacoesRecorrenteDisciplinasModulo
        Inherits ActiveRecord(Of HabilitacoesRecorrenteDisciplinasModulo)

        ''' <summary>
        ''' Describes table M_HabilitacoesRecorrenteDisciplinasModulos, keyed by
        ''' PK_HabilitacoesRecorrenteDisciplinasModulos. It must come before the column field below,
        ''' which GetColumn reads from it, since shared fields initialise in declaration order.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_HabilitacoesRecorrenteDisciplinasModulos", "PK_HabilitacoesRecorrenteDisciplinasModulos", "Recorrente")

        ''' <summary>
        ''' The only TableColumn field is the link column, which is named after the key of the
        ''' subject table M_HabilitacoesRecorrenteDisciplinas. The grade and date columns are
        ''' reached by name only.
        ''' </summary>
        Public Shared ReadOnly Fk_HabilitacoesRecorrenteDisciplinasColumn As TableSchema.TableColumn = Schema.GetColumn("FK_HabilitacoesRecorrenteDisciplinas")

        ''' <summary>
        ''' Each entry has a property that uses the same literal. ProvaRecuperacao and
        ''' AprovacaoAdministrativa have properties but no entry here, so code that builds queries
        ''' from Columns cannot name them this way.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_HabilitacoesRecorrenteDisciplinasModulos As String = "PK_HabilitacoesRecorrenteDisciplinasModulos"
            Public Shared Fk_HabilitacoesRecorrenteDisciplinas As String = "FK_HabilitacoesRecorrenteDisciplinas"
            Public Shared Fk_Modulo As String = "FK_Modulo"
            Public Shared Nota As String = "Nota"
            Public Shared DataNota As String = "DataNota"
            Public Shared Fk_Alinea As String = "FK_Alinea"
            Public Shared NotaEquivalencia As String = "NotaEquivalencia"
            Public Shared Fk_Situacao As String = "FK_Situacao"
        End Class

        ''' <summary>
        ''' Creates a record without a key, for a new module row.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' The key column is both readable and writable here, like every other column of the
        ''' record.
        ''' </summary>
        Public Property Pk_HabilitacoesRecorrenteDisciplinasModulos As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrenteDisciplinasModulos")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_HabilitacoesRecorrenteDisciplinasModulos", value)
            End Set
        End Property

        Public Property Fk_HabilitacoesRecorrenteDisciplinas As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_HabilitacoesRecorrenteDisciplinas")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_HabilitacoesRecorrenteDisciplinas", value)
            End Set
        End Property

        Public Property Fk_Modulo As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Modulo")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Modulo", value)
            End Set
        End Property

        ''' <summary>
        ''' Nota is a Double and DataNota a Date, so neither property can return null. The class
        ''' never sets or checks one from the other.
        ''' </summary>
        Public Property Nota As Double
            Get
                Return GetColumnValue(Of Double)("Nota")
            End Get
            Set(value As Double)
                SetColumnValue("Nota", value)
            End Set
        End Property

        Public Property DataNota As Date
            Get
                Return GetColumnValue(Of Date)("DataNota")
            End Get
            Set(value As Date)
                SetColumnValue("DataNota", value)
            End Set
        End Property

        Public Property Fk_Alinea As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Alinea")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Alinea", value)
            End Set
        End Property

        ''' <summary>
        ''' NotaEquivalencia, ProvaRecuperacao and AprovacaoAdministrativa are three separate
        ''' Boolean columns. This class sets no rule between them, so any combination can be
        ''' written.
        ''' </summary>
        Public Property NotaEquivalencia As Boolean
            Get
                Return GetColumnValue(Of Boolean)("NotaEquivalencia")
            End Get
            Set(value As Boolean)
                SetColumnValue("NotaEquivalencia", value)
            End Set
        End Property

        Public Property ProvaRecuperacao As Boolean
            Get
                Return GetColumnValue(Of Boolean)("ProvaRecuperacao")
            End Get
            Set(value As Boolean)
                SetColumnValue("ProvaRecuperacao", value)
            End Set
        End Property

        Public Property AprovacaoAdministrativa As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AprovacaoAdministrativa")
            End Get
            Set(value As Boolean)
                SetColumnValue("AprovacaoAdministrativa", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_Situacao is a plain Integer link. The class does not check it against any other
        ''' table.
        ''' </summary>
        Public Property Fk_Situacao As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Situacao")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Situacao", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of module rows that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class HabilitacoesRecorrenteDisciplinasModuloCollection
        Inherits ActiveList(Of HabilitacoesRecorrenteDisciplinasModulo, HabilitacoesRecorrenteDisciplinasModuloCollection)
    End Class
End Namespace
