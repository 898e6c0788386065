Namespace DAL
    ''' <summary>A user of the program (table RM_Utilizador).</summary>
    Public Class Utilizador
        Inherits ActiveRecord(Of Utilizador)

        ''' <summary>
        ''' Shared fields initialise in the order they are written, so Schema must stay above the
        ''' column handles below. GetColumn runs against Schema when the type loads, and moving
        ''' Schema lower would leave it unset when those calls run.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("RM_Utilizador", "PK_Utilizador", "Recorrente")

        Public Shared ReadOnly Pk_UtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Utilizador")
        Public Shared ReadOnly NomeUtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("NomeUtilizador")

        ''' <summary>
        ''' These names are for building queries, and only NomeUtilizador is listed. Login, Password
        ''' and Email have no constant, so the literal strings in their properties are the only
        ''' place this class spells those column names.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared NomeUtilizador As String = "NomeUtilizador"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Every property reads and writes through the base by a literal column name, so a typo in
        ''' any of these strings is not caught by the compiler.
        ''' </summary>
        Public Property Pk_Utilizador As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Utilizador")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Utilizador", value)
            End Set
        End Property

        Public Property Login As String
            Get
                Return GetColumnValue(Of String)("Login")
            End Get
            Set(value As String)
                SetColumnValue("Login", value)
            End Set
        End Property

        Public Property Password As String
            Get
                Return GetColumnValue(Of String)("Password")
            End Get
            Set(value As String)
                SetColumnValue("Password", value)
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
    End Class

    Public Class UtilizadorCollection
        Inherits ActiveList(Of Utilizador, UtilizadorCollection)
    End Class
End Namespace
