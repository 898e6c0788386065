Namespace DAL
    ''' <summary>A student's enrolment (table M_Matricula).</summary>
    Public Class Matricula
        Inherits ActiveRecord(Of Matricula)

        ''' <summary>
        ''' Describes table M_Matricula, keyed by PK_Matricula. The two column fields below read
        ''' from it during shared initialisation.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_Matricula", "PK_Matricula", "Recorrente")

        ''' <summary>
        ''' Only the key and FK_Aluno get TableColumn fields.
        ''' </summary>
        Public Shared ReadOnly Pk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Matricula")
        Public Shared ReadOnly Fk_AlunoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Aluno")

        ''' <summary>
        ''' Lists three names. EncarregadoEducacao, EscalaoAse and all the AutorizaSair columns have
        ''' properties but no entry here.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_Matricula As String = "PK_Matricula"
            Public Shared Fk_Aluno As String = "FK_Aluno"
            Public Shared NumeroOrdemTurma As String = "NumeroOrdemTurma"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_Matricula As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Matricula")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Matricula", value)
            End Set
        End Property

        Public Property Fk_Aluno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Aluno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Aluno", value)
            End Set
        End Property

        Public Property NumeroOrdemTurma As Integer
            Get
                Return GetColumnValue(Of Integer)("NumeroOrdemTurma")
            End Get
            Set(value As Integer)
                SetColumnValue("NumeroOrdemTurma", value)
            End Set
        End Property

        ''' <summary>
        ''' EncarregadoEducacao is stored as an Integer and EscalaoAse as a String.
        ''' </summary>
        Public Property EncarregadoEducacao As Integer
            Get
                Return GetColumnValue(Of Integer)("EncarregadoEducacao")
            End Get
            Set(value As Integer)
                SetColumnValue("EncarregadoEducacao", value)
            End Set
        End Property

        Public Property EscalaoAse As String
            Get
                Return GetColumnValue(Of String)("EscalaoAse")
            End Get
            Set(value As String)
                SetColumnValue("EscalaoAse", value)
            End Set
        End Property

        ''' <summary>
        ''' Each AutorizaSair column has a Boolean property and a HasValue partner. The Boolean type
        ''' cannot express a null column, so read the partner to tell a stored value from an empty
        ''' one.
        ''' </summary>
        Public Property AutorizaSairLivre As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairLivre")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairLivre", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter reports HasColumnValue for AutorizaSairLivre. The setter acts only on False,
        ''' writing DBNull.Value to clear the column. Assigning True does nothing, so to store a
        ''' value you must assign AutorizaSairLivre itself.
        ''' </summary>
        Public Property AutorizaSairLivreHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairLivre")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairLivre", DBNull.Value)
            End Set
        End Property

        Public Property AutorizaSairTempo As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairTempo")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairTempo", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the AutorizaSairLivreHasValue pattern: False clears AutorizaSairTempo to
        ''' DBNull.Value, and True leaves the column untouched.
        ''' </summary>
        Public Property AutorizaSairTempoHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairTempo")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairTempo", DBNull.Value)
            End Set
        End Property

        Public Property AutorizaSairIntervalos As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairIntervalos")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairIntervalos", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern. For example, AutorizaSairIntervalosHasValue = False writes
        ''' DBNull.Value, and a later True restores nothing.
        ''' </summary>
        Public Property AutorizaSairIntervalosHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairIntervalos")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairIntervalos", DBNull.Value)
            End Set
        End Property

        Public Property AutorizaSairAcompanhado As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairAcompanhado")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairAcompanhado", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern. Only assigning AutorizaSairAcompanhado gives the column a
        ''' value again after it has been cleared here.
        ''' </summary>
        Public Property AutorizaSairAcompanhadoHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairAcompanhado")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairAcompanhado", DBNull.Value)
            End Set
        End Property

        Public Property AutorizaSairFuros As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairFuros")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairFuros", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern. For example, after AutorizaSairFurosHasValue = False, setting
        ''' it to True keeps the column null, while AutorizaSairFuros = True stores a value.
        ''' </summary>
        Public Property AutorizaSairFurosHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairFuros")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairFuros", DBNull.Value)
            End Set
        End Property

        Public Property AutorizaSairAlmoco As Boolean
            Get
                Return GetColumnValue(Of Boolean)("AutorizaSairAlmoco")
            End Get
            Set(value As Boolean)
                SetColumnValue("AutorizaSairAlmoco", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern for AutorizaSairAlmoco: False clears the column, and True is
        ''' ignored.
        ''' </summary>
        Public Property AutorizaSairAlmocoHasValue As Boolean
            Get
                Return HasColumnValue("AutorizaSairAlmoco")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("AutorizaSairAlmoco", DBNull.Value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of enrolments that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class MatriculaCollection
        Inherits ActiveList(Of Matricula, MatriculaCollection)
    End Class
End Namespace
