Namespace DAL
    ''' <summary>A subject (table C_Disciplina).</summary>
    Public Class Disciplina
        Inherits ActiveRecord(Of Disciplina)

        ''' <summary>
        ''' Disciplina is the only class here exposing all three constructor forms: empty, by key,
        ''' and by column name and value.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_Disciplina", "PK_Disciplina", "Recorrente")

        ''' <summary>
        ''' These three fields are filled from Schema in declaration order, so they must stay below
        ''' it; each repeats a name also held in Columns.
        ''' </summary>
        Public Shared ReadOnly Pk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Disciplina")
        Public Shared ReadOnly NomeExtensoColumn As TableSchema.TableColumn = Schema.GetColumn("NomeExtenso")
        Public Shared ReadOnly SiglaColumn As TableSchema.TableColumn = Schema.GetColumn("Sigla")

        Public NotInheritable Class Columns
            Public Shared Pk_Disciplina As String = "PK_Disciplina"
            Public Shared NomeExtenso As String = "NomeExtenso"
            Public Shared Sigla As String = "Sigla"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' The column name is a string, so a misspelt name is caught only when the base class uses
        ''' it, not at compile time.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Pk_Disciplina As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Disciplina")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Disciplina", value)
            End Set
        End Property

        Public Property NomeExtenso As String
            Get
                Return GetColumnValue(Of String)("NomeExtenso")
            End Get
            Set(value As String)
                SetColumnValue("NomeExtenso", value)
            End Set
        End Property

        ''' <summary>
        ''' "Sigla" is written in three places (SiglaColumn, Columns.Sigla and this accessor), so
        ''' renaming the column means changing all three.
        ''' </summary>
        Public Property Sigla As String
            Get
                Return GetColumnValue(Of String)("Sigla")
            End Get
            Set(value As String)
                SetColumnValue("Sigla", value)
            End Set
        End Property
    End Class

    Public Class DisciplinaCollection
        Inherits ActiveList(Of Disciplina, DisciplinaCollection)
    End Class
End Namespace
