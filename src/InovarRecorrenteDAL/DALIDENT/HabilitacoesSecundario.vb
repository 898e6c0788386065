Namespace DALIDENT
    ''' <summary>A student's secondary-school qualification (table I_HabilitacoesSecundario).</summary>
    Public Class HabilitacoesSecundario
        Inherits ActiveRecord(Of HabilitacoesSecundario)

        Public Shared ReadOnly Schema As New TableSchema.Table("I_HabilitacoesSecundario", "PK_HabilitacoesSecundario", "Ident")

        ''' <summary>
        ''' FK_Aluno has a name constant but no property here. A query can name the column through
        ''' this constant, but its value is not exposed as a typed member.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Aluno As String = "FK_Aluno"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        ''' <summary>
        ''' The key string must match the second argument of Schema. Renaming one without the other
        ''' would make the property and the schema disagree about the key.
        ''' </summary>
        Public Property Pk_HabilitacoesSecundario As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_HabilitacoesSecundario")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_HabilitacoesSecundario", value)
            End Set
        End Property
    End Class

    Public Class HabilitacoesSecundarioCollection
        Inherits ActiveList(Of HabilitacoesSecundario, HabilitacoesSecundarioCollection)
    End Class
End Namespace
