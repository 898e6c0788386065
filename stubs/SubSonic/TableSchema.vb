' Stand-in for the SubSonic 2 ORM (not served by NuGet): table and column descriptions. A table's columns are
' read from the database the first time they are needed.
Imports System.Configuration

Public Class TableSchema

    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property PrimaryKey As String
        Public ReadOnly Property ProviderName As String
        Private _columns As DataColumnCollection

        ''' <param name="providerName">name of the connection string (host configuration) of the table's database</param>
        Public Sub New(name As String, primaryKey As String, providerName As String)
            Me.Name = name
            Me.PrimaryKey = primaryKey
            Me.ProviderName = providerName
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return ConfigurationManager.ConnectionStrings(ProviderName).ConnectionString
            End Get
        End Property

        Public ReadOnly Property QuotedName As String
            Get
                Return "`" & Name & "`"
            End Get
        End Property

        ''' <summary>The table's columns as the database has them.</summary>
        Public ReadOnly Property Columns As DataColumnCollection
            Get
                If _columns Is Nothing Then
                    _columns = DbBridge.GetDataSet(ConnectionString, "SELECT * FROM " & QuotedName & " LIMIT 0").Tables(0).Columns
                End If
                Return _columns
            End Get
        End Property

        Public Function HasColumn(columnName As String) As Boolean
            Return Columns.Contains(columnName)
        End Function

        Public Function GetColumn(columnName As String) As TableColumn
            Return New TableColumn(Me, columnName)
        End Function
    End Class

    Public Class TableColumn
        Public ReadOnly Property Table As Table
        Public ReadOnly Property ColumnName As String

        Public Sub New(table As Table, columnName As String)
            Me.Table = table
            Me.ColumnName = columnName
        End Sub

        Public ReadOnly Property QualifiedName As String
            Get
                Return Table.QuotedName & ".`" & ColumnName & "`"
            End Get
        End Property
    End Class

End Class

Public Enum AggregateFunction
    GroupBy
    Max
End Enum

Public Enum Comparison
    [In]
End Enum
