Namespace DAL
    ''' <summary>A subject of a qualification record (table M_HabilitacoesRecorrenteDisciplinas).</summary>
    Public Class HabilitacoesRecorrenteDisciplina
        Inherits ActiveRecord(Of HabilitacoesRecorrenteDisciplina)

        ''' <summary>
        ''' Describes table M_HabilitacoesRecorrenteDisciplinas, with
        ''' PK_HabilitacoesRecorrenteDisciplinas as its key name. It must stay above the two column
        ''' fields below, which read from it through GetColumn, because shared fields initialise in
        ''' the order they are declared.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_HabilitacoesRecorrenteDisciplinas", "PK_HabilitacoesRecorrenteDisciplinas", "Recorrente")

        ''' <summary>
        ''' Only the parent link and the key get TableColumn fields. FK_Disciplina,
        ''' FK_GrupoOpcaoDisciplina and FK_Componente are reachable only by their string names in
        ''' Columns.
        ''' </summary>
        Public Shared ReadOnly Fk_HabilitacoesRecorrenteColumn As TableSchema.TableColumn = Schema.GetColumn("FK_HabilitacoesRecorrente")
        Public Shared ReadOnly Pk_HabilitacoesRecorrenteDisciplinasColumn As TableSchema.TableColumn = Schema.GetColumn("PK_HabilitacoesRecorrenteDisciplinas")

        ''' <summary>
        ''' Each string must equal the literal the matching property passes to GetColumnValue and
        ''' SetColumnValue, so renaming a column means changing both places together. NomeDisciplina
        ''' and ClassificacaoFinal have properties but no entry here.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_HabilitacoesRecorrenteDisciplinas As String = "PK_HabilitacoesRecorrenteDisciplinas"
            Public Shared Fk_HabilitacoesRecorrente As String = "FK_HabilitacoesRecorrente"
            Public Shared Fk_Disciplina As String = "FK_Disciplina"
            Public Shared Fk_GrupoOpcaoDisciplina As String = "FK_GrupoOpcaoDisciplina"
            Public Shared Fk_Componente As String = "FK_Componente"
        End Class

        ''' <summary>
        ''' Creates a record with no key given, for filling in through the setters.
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
        ''' Every property below reads and writes its column by the literal name, with the requested
        ''' type given as the Of argument. The Integer, Double and Date property types cannot
        ''' themselves hold a database null.
        ''' </summary>
        Public Property Pk_HabilitacoesRecorrenteDisciplinas As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrenteDisciplinas")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_HabilitacoesRecorrenteDisciplinas", value)
            End Set
        End Property

        Public Property Fk_HabilitacoesRecorrente As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_HabilitacoesRecorrente")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_HabilitacoesRecorrente", value)
            End Set
        End Property

        Public Property Fk_Disciplina As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Disciplina")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Disciplina", value)
            End Set
        End Property

        Public Property Fk_GrupoOpcaoDisciplina As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_GrupoOpcaoDisciplina")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_GrupoOpcaoDisciplina", value)
            End Set
        End Property

        Public Property Fk_Componente As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Componente")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Componente", value)
            End Set
        End Property

        ''' <summary>
        ''' NomeDisciplina is the only String column of this record and is written exactly as given,
        ''' with no length or content check.
        ''' </summary>
        Public Property NomeDisciplina As String
            Get
                Return GetColumnValue(Of String)("NomeDisciplina")
            End Get
            Set(value As String)
                SetColumnValue("NomeDisciplina", value)
            End Set
        End Property

        ''' <summary>
        ''' The final grade is held as a Double, while every link column above is an Integer.
        ''' </summary>
        Public Property ClassificacaoFinal As Double
            Get
                Return GetColumnValue(Of Double)("ClassificacaoFinal")
            End Get
            Set(value As Double)
                SetColumnValue("ClassificacaoFinal", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds nothing of its own. It only names the record type and itself as the two type arguments
    ''' of ActiveList.
    ''' </summary>
    Public Class HabilitacoesRecorrenteDisciplinaCollection
        Inherits ActiveList(Of HabilitacoesRecorrenteDisciplina, HabilitacoesRecorrenteDisciplinaCollection)
    End Class
End Namespace
