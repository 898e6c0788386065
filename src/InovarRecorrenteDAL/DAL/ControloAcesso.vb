Namespace DAL
    ''' <summary>A user's entry to and exit from the program (table RM_ControloAcesso).</summary>
    Public Class ControloAcesso
        Inherits ActiveRecord(Of ControloAcesso)

        ''' <summary>
        ''' The table name carries the RM_ prefix, where the other tables here use C_, D_ or M_.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("RM_ControloAcesso", "PK_ControloAcesso", "Recorrente")

        ''' <summary>
        ''' Resolved from Schema during shared initialisation, so this declaration must stay below
        ''' Schema.
        ''' </summary>
        Public Shared ReadOnly Fk_UtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Utilizador")

        ''' <summary>
        ''' Only FK_Utilizador and DataEntrada are named here, although six columns are mapped
        ''' below; the others are reached through the accessors' literals.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Utilizador As String = "FK_Utilizador"
            Public Shared DataEntrada As String = "DataEntrada"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' The key has a public setter like every other column, so callers can overwrite it.
        ''' </summary>
        Public Property Pk_ControloAcesso As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_ControloAcesso")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_ControloAcesso", value)
            End Set
        End Property

        Public Property Fk_Utilizador As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Utilizador")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Utilizador", value)
            End Set
        End Property

        Public Property TipoUtilizador As String
            Get
                Return GetColumnValue(Of String)("TipoUtilizador")
            End Get
            Set(value As String)
                SetColumnValue("TipoUtilizador", value)
            End Set
        End Property

        ''' <summary>
        ''' The address is stored as text in whatever form the caller supplies; nothing here checks
        ''' or parses it.
        ''' </summary>
        Public Property EnderecoIP As String
            Get
                Return GetColumnValue(Of String)("EnderecoIP")
            End Get
            Set(value As String)
                SetColumnValue("EnderecoIP", value)
            End Set
        End Property

        ''' <summary>
        ''' Here the entry time is a Date, while DTOControloAcesso carries entry and exit as text,
        ''' with "--" for none; this class does no such conversion.
        ''' </summary>
        Public Property DataEntrada As Date
            Get
                Return GetColumnValue(Of Date)("DataEntrada")
            End Get
            Set(value As Date)
                SetColumnValue("DataEntrada", value)
            End Set
        End Property

        ''' <summary>
        ''' Being a value type, DataSaida cannot signal a missing exit as Nothing, and there is no
        ''' HasValue companion like the one on AnoLectivoTempoLectivo.Tempo.
        ''' </summary>
        Public Property DataSaida As Date
            Get
                Return GetColumnValue(Of Date)("DataSaida")
            End Get
            Set(value As Date)
                SetColumnValue("DataSaida", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' DTOControloAcesso also carries NomeUtilizador, which this record does not map.
    ''' </summary>
    Public Class ControloAcessoCollection
        Inherits ActiveList(Of ControloAcesso, ControloAcessoCollection)
    End Class
End Namespace
