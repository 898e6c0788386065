Namespace DALIDENT
    ''' <summary>A teacher (table D_Professor).</summary>
    Public Class Professor
        Inherits ActiveRecord(Of Professor)

        Public Shared ReadOnly Schema As New TableSchema.Table("D_Professor", "PK_Professor", "Ident")

        ''' <summary>
        ''' Constants cover only the key and NumeroContribuinte, so those two can be named in
        ''' lookups. Nome, NomeReduzido, Email and NumID are reached only through the literal
        ''' strings below.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_Professor As String = "PK_Professor"
            Public Shared NumeroContribuinte As String = "NumeroContribuinte"
        End Class

        Public Sub New()
        End Sub

        Public Property Pk_Professor As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Professor")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Professor", value)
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

        Public Property NomeReduzido As String
            Get
                Return GetColumnValue(Of String)("NomeReduzido")
            End Get
            Set(value As String)
                SetColumnValue("NomeReduzido", value)
            End Set
        End Property

        ''' <summary>
        ''' Because this is a String, leading zeros survive: "012345678" stays nine characters,
        ''' whereas an Integer would drop the zero.
        ''' </summary>
        Public Property NumeroContribuinte As String
            Get
                Return GetColumnValue(Of String)("NumeroContribuinte")
            End Get
            Set(value As String)
                SetColumnValue("NumeroContribuinte", value)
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

        ''' <summary>
        ''' NumID is a String with no format check. It is separate from Pk_Professor, which is the
        ''' Integer key named in Schema.
        ''' </summary>
        Public Property NumID As String
            Get
                Return GetColumnValue(Of String)("NumID")
            End Get
            Set(value As String)
                SetColumnValue("NumID", value)
            End Set
        End Property
    End Class

    Public Class ProfessorCollection
        Inherits ActiveList(Of Professor, ProfessorCollection)
    End Class
End Namespace
