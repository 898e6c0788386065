Namespace DAL
    ''' <summary>A student's qualification record for a course (table M_HabilitacoesRecorrente).</summary>
    Public Class HabilitacoesRecorrente
        Inherits ActiveRecord(Of HabilitacoesRecorrente)

        ''' <summary>
        ''' Qualifications for a course are kept in M_HabilitacoesRecorrente, separate from
        ''' M_Habilitacao.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_HabilitacoesRecorrente", "PK_HabilitacoesRecorrente", "Recorrente")

        ''' <summary>
        ''' Must stay below Schema, because shared initialisers run in declaration order.
        ''' </summary>
        Public Shared ReadOnly Pk_HabilitacoesRecorrenteColumn As TableSchema.TableColumn = Schema.GetColumn("PK_HabilitacoesRecorrente")

        ''' <summary>
        ''' Columns names only the key, FK_Aluno and FK_Curso, so queries on the other mapped
        ''' columns use the accessors' literals.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_HabilitacoesRecorrente As String = "PK_HabilitacoesRecorrente"
            Public Shared Fk_Aluno As String = "FK_Aluno"
            Public Shared Fk_Curso As String = "FK_Curso"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' One of three constructor forms, alongside the empty and the key-only constructors.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Pk_HabilitacoesRecorrente As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrente")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_HabilitacoesRecorrente", value)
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

        ''' <summary>
        ''' FK_Curso matches, by name, the key of Curso (PK_Curso), but it is stored as a plain
        ''' Integer with no Curso object behind it.
        ''' </summary>
        Public Property Fk_Curso As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Curso")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Curso", value)
            End Set
        End Property

        ''' <summary>
        ''' NomeCurso is its own column, read and written independently of Curso.Nome, so the two
        ''' can hold different text.
        ''' </summary>
        Public Property NomeCurso As String
            Get
                Return GetColumnValue(Of String)("NomeCurso")
            End Get
            Set(value As String)
                SetColumnValue("NomeCurso", value)
            End Set
        End Property

        ''' <summary>
        ''' MediaCurso and MediaAcessoES are binary Double values, so a decimal such as 14.3 may not
        ''' be stored exactly; round before displaying or comparing for equality.
        ''' </summary>
        Public Property MediaCurso As Double
            Get
                Return GetColumnValue(Of Double)("MediaCurso")
            End Get
            Set(value As Double)
                SetColumnValue("MediaCurso", value)
            End Set
        End Property

        Public Property MediaAcessoES As Double
            Get
                Return GetColumnValue(Of Double)("MediaAcessoES")
            End Get
            Set(value As Double)
                SetColumnValue("MediaAcessoES", value)
            End Set
        End Property

        ''' <summary>
        ''' DataCartaCurso and Data are Date value types, so neither property can hand back Nothing
        ''' for an absent date.
        ''' </summary>
        Public Property DataCartaCurso As Date
            Get
                Return GetColumnValue(Of Date)("DataCartaCurso")
            End Get
            Set(value As Date)
                SetColumnValue("DataCartaCurso", value)
            End Set
        End Property

        Public Property Data As Date
            Get
                Return GetColumnValue(Of Date)("Data")
            End Get
            Set(value As Date)
                SetColumnValue("Data", value)
            End Set
        End Property

        ''' <summary>
        ''' TermoLivro and TermoFolha are strings, so book and page references keep any letters or
        ''' leading zeros as entered.
        ''' </summary>
        Public Property TermoLivro As String
            Get
                Return GetColumnValue(Of String)("TermoLivro")
            End Get
            Set(value As String)
                SetColumnValue("TermoLivro", value)
            End Set
        End Property

        Public Property TermoFolha As String
            Get
                Return GetColumnValue(Of String)("TermoFolha")
            End Get
            Set(value As String)
                SetColumnValue("TermoFolha", value)
            End Set
        End Property

        ''' <summary>
        ''' The year of completion is free text, not a key into AnoLectivo, so nothing here ties it
        ''' to a C_AnoLectivo row.
        ''' </summary>
        Public Property AnoLectivoConclusao As String
            Get
                Return GetColumnValue(Of String)("AnoLectivoConclusao")
            End Get
            Set(value As String)
                SetColumnValue("AnoLectivoConclusao", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Passing its own type as the second argument lets ActiveList refer to this concrete
    ''' collection.
    ''' </summary>
    Public Class HabilitacoesRecorrenteCollection
        Inherits ActiveList(Of HabilitacoesRecorrente, HabilitacoesRecorrenteCollection)
    End Class
End Namespace
