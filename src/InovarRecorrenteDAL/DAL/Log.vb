Namespace DAL
    ''' <summary>An entry of the program's log (table M_Log).</summary>
    Public Class Log
        Inherits ActiveRecord(Of Log)

        ''' <summary>
        ''' Describes table M_Log, keyed by PK_Log. That key has no property here.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_Log", "PK_Log", "Recorrente")

        ''' <summary>
        ''' ProgressKey is the only listed name, so it is the one column a caller can pass to the
        ''' two-argument constructor without a literal.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared ProgressKey As String = "ProgressKey"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes a column name and a value to the base constructor, for example
        ''' New(Log.Columns.ProgressKey, key).
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Assuntos As String
            Get
                Return GetColumnValue(Of String)("Assuntos")
            End Get
            Set(value As String)
                SetColumnValue("Assuntos", value)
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

        ''' <summary>
        ''' CreatedBy, Assuntos and Descricao are Strings that the class writes as given, with no
        ''' length or content check.
        ''' </summary>
        Public Property CreatedBy As String
            Get
                Return GetColumnValue(Of String)("CreatedBy")
            End Get
            Set(value As String)
                SetColumnValue("CreatedBy", value)
            End Set
        End Property

        ''' <summary>
        ''' Data is a Date column, so the property cannot return null.
        ''' </summary>
        Public Property Data As Date
            Get
                Return GetColumnValue(Of Date)("Data")
            End Get
            Set(value As Date)
                SetColumnValue("Data", value)
            End Set
        End Property

        Public Property ProgressKey As String
            Get
                Return GetColumnValue(Of String)("ProgressKey")
            End Get
            Set(value As String)
                SetColumnValue("ProgressKey", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of log entries that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class LogCollection
        Inherits ActiveList(Of Log, LogCollection)
    End Class
End Namespace
