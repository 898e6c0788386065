' Stand-in for the maker's core library (InovarMais.Core), which can't be had: runs hand-written SQL on a connection
' string through the database stand-in (DbBridge), and names the databases of BdItem.
Imports System.Configuration

Public NotInheritable Class SQL

    ''' <summary>Runs the text and returns its first result table (an empty one for a statement without rows, and for
    ''' empty text, which runs nothing: ImpProfessores reads its non-teaching staff with an empty query).</summary>
    Public Shared Function Q(connectionString As String, sql As String) As DataTable
        If String.IsNullOrWhiteSpace(sql) Then Return New DataTable()
        Return DbBridge.GetDataSet(connectionString, sql).Tables(0)
    End Function

    ''' <summary>Runs a statement that returns no rows.</summary>
    Public Shared Sub X(connectionString As String, sql As String)
        DbBridge.Execute(connectionString, sql)
    End Sub

End Class

Namespace [Shared]
    ''' <summary>Connection strings (host configuration) of the databases that hand-written SQL reaches.</summary>
    Public NotInheritable Class BdItem
        Public Shared ReadOnly Property Inovar As String
            Get
                Return ConfigurationManager.ConnectionStrings("Inovar").ConnectionString
            End Get
        End Property

        Public Shared ReadOnly Property Ident As String
            Get
                Return ConfigurationManager.ConnectionStrings("Ident").ConnectionString
            End Get
        End Property

        Public Shared ReadOnly Property Estatistica As String
            Get
                Return ConfigurationManager.ConnectionStrings("Estatistica").ConnectionString
            End Get
        End Property
    End Class
End Namespace
