Namespace DALIDENT
    ''' <summary>A school of the school group (table C_EscolasAgrupamento).</summary>
    Public Class EscolasAgrupamento
        Inherits ActiveRecord(Of EscolasAgrupamento)

        Public Shared ReadOnly Schema As New TableSchema.Table("C_EscolasAgrupamento", "PK_EscolasAgrupamento", "Ident")

        ''' <summary>
        ''' FK_EscolaSede is listed here but has no property in this class, so this constant is the
        ''' only named handle on that column.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_EscolaSede As String = "FK_EscolaSede"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The column name and value go unchanged to the ActiveRecord base constructor. This class
        ''' adds no checking, so an unknown column name is left for the base to handle.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property CodigoEscola As String
            Get
                Return GetColumnValue(Of String)("CodigoEscola")
            End Get
            Set(value As String)
                SetColumnValue("CodigoEscola", value)
            End Set
        End Property
    End Class

    Public Class EscolasAgrupamentoCollection
        Inherits ActiveList(Of EscolasAgrupamento, EscolasAgrupamentoCollection)
    End Class
End Namespace
