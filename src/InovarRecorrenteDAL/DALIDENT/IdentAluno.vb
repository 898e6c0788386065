Namespace DALIDENT
    ''' <summary>A student's identification (table I_IdentAluno).</summary>
    Public Class IdentAluno
        Inherits ActiveRecord(Of IdentAluno)

        Public Shared ReadOnly Schema As New TableSchema.Table("I_IdentAluno", "PK_IdentAluno", "Ident")

        ''' <summary>
        ''' Only the key and Nome have name constants. Every other column is reached solely through
        ''' the literal string in its property.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_IdentAluno As String = "PK_IdentAluno"
            Public Shared Nome As String = "Nome"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' keyID goes unchanged to the ActiveRecord base. Because the parameter is Object, nothing
        ''' here checks that it is an Integer like Pk_IdentAluno.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_IdentAluno As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_IdentAluno")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_IdentAluno", value)
            End Set
        End Property

        Public Property Nome As String
            Get
                Return GetColumnValue(Of String)("Nome")
            End Get
            Set(value As String)
                SetColumnValue("Nome", value)
            End Set
        End Property

        ''' <summary>
        ''' NumeroProcesso, Id_Codigo_Postal and Id_Freguesia_Residencia have no HasValue partner. A
        ''' caller therefore has no typed way here to tell a stored null from whatever
        ''' GetColumnValue returns for it.
        ''' </summary>
        Public Property NumeroProcesso As Integer
            Get
                Return GetColumnValue(Of Integer)("NumeroProcesso")
            End Get
            Set(value As Integer)
                SetColumnValue("NumeroProcesso", value)
            End Set
        End Property

        ''' <summary>
        ''' The property type is a non-nullable Date, so the getter cannot express a missing value.
        ''' Check NascimentoHasValue before relying on the result.
        ''' </summary>
        Public Property Nascimento As Date
            Get
                Return GetColumnValue(Of Date)("Nascimento")
            End Get
            Set(value As Date)
                SetColumnValue("Nascimento", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter reports HasColumnValue for Nascimento. The setter acts only on False, writing
        ''' DBNull.Value, and setting True does nothing. A value comes back only by assigning
        ''' Nascimento itself.
        ''' </summary>
        Public Property NascimentoHasValue As Boolean
            Get
                Return HasColumnValue("Nascimento")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("Nascimento", DBNull.Value)
            End Set
        End Property

        Public Property NFiscal As Integer
            Get
                Return GetColumnValue(Of Integer)("NFiscal")
            End Get
            Set(value As Integer)
                SetColumnValue("NFiscal", value)
            End Set
        End Property

        ''' <summary>
        ''' This follows the same pattern as NascimentoHasValue: False clears the column to
        ''' DBNull.Value and True is ignored.
        ''' </summary>
        Public Property NFiscalHasValue As Boolean
            Get
                Return HasColumnValue("NFiscal")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("NFiscal", DBNull.Value)
            End Set
        End Property

        Public Property Sexo As String
            Get
                Return GetColumnValue(Of String)("Sexo")
            End Get
            Set(value As String)
                SetColumnValue("Sexo", value)
            End Set
        End Property

        Public Property Residencia As String
            Get
                Return GetColumnValue(Of String)("Residencia")
            End Get
            Set(value As String)
                SetColumnValue("Residencia", value)
            End Set
        End Property

        Public Property Id_Codigo_Postal As Integer
            Get
                Return GetColumnValue(Of Integer)("ID_Codigo_Postal")
            End Get
            Set(value As Integer)
                SetColumnValue("ID_Codigo_Postal", value)
            End Set
        End Property

        Public Property Id_Freguesia_Residencia As Integer
            Get
                Return GetColumnValue(Of Integer)("ID_Freguesia_Residencia")
            End Get
            Set(value As Integer)
                SetColumnValue("ID_Freguesia_Residencia", value)
            End Set
        End Property

        ''' <summary>
        ''' The column is upper-case TELEFONE1 in both the property and its string, unlike the
        ''' mixed-case names around it. The string, not the property name, selects the column.
        ''' </summary>
        Public Property TELEFONE1 As String
            Get
                Return GetColumnValue(Of String)("TELEFONE1")
            End Get
            Set(value As String)
                SetColumnValue("TELEFONE1", value)
            End Set
        End Property

        Public Property Telemovel As String
            Get
                Return GetColumnValue(Of String)("Telemovel")
            End Get
            Set(value As String)
                SetColumnValue("Telemovel", value)
            End Set
        End Property

        Public Property Email As String
            Get
                Return GetColumnValue(Of String)("Email")
            End Get
            Set(value As String)
                SetColumnValue("Email", value)
            End Set
        End Property

        Public Property Id_Nacionalidade As Integer
            Get
                Return GetColumnValue(Of Integer)("ID_Nacionalidade")
            End Get
            Set(value As Integer)
                SetColumnValue("ID_Nacionalidade", value)
            End Set
        End Property

        ''' <summary>
        ''' Only False has an effect, as with the other HasValue pairs. It stores DBNull.Value, so
        ''' the reference is removed rather than set to 0.
        ''' </summary>
        Public Property Id_NacionalidadeHasValue As Boolean
            Get
                Return HasColumnValue("ID_Nacionalidade")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("ID_Nacionalidade", DBNull.Value)
            End Set
        End Property

        Public Property Id_NaturalidadePais As Integer
            Get
                Return GetColumnValue(Of Integer)("ID_NaturalidadePais")
            End Get
            Set(value As Integer)
                SetColumnValue("ID_NaturalidadePais", value)
            End Set
        End Property

        ''' <summary>
        ''' Clearing through this setter is the way to store no value. Assigning Id_NaturalidadePais
        ''' = 0 would store the number 0 instead.
        ''' </summary>
        Public Property Id_NaturalidadePaisHasValue As Boolean
            Get
                Return HasColumnValue("ID_NaturalidadePais")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("ID_NaturalidadePais", DBNull.Value)
            End Set
        End Property
    End Class

    Public Class IdentAlunoCollection
        Inherits ActiveList(Of IdentAluno, IdentAlunoCollection)
    End Class
End Namespace
