Namespace DAL
    ''' <summary>A subject of a course's curriculum (table C_MatrizCurricular).</summary>
    Public Class MatrizCurricular
        Inherits ActiveRecord(Of MatrizCurricular)

        ''' <summary>
        ''' Describes table C_MatrizCurricular, keyed by PK_MatrizCurricular. Its prefix is C_,
        ''' unlike the M_ tables beside it, and the five column fields below read from it.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_MatrizCurricular", "PK_MatrizCurricular", "Recorrente")

        ''' <summary>
        ''' Every key and link column has a TableColumn field. Ordem, the only other column, has
        ''' none.
        ''' </summary>
        Public Shared ReadOnly Pk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("PK_MatrizCurricular")
        Public Shared ReadOnly Fk_CursoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Curso")
        Public Shared ReadOnly Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")
        Public Shared ReadOnly Fk_ComponenteFormacaoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ComponenteFormacao")
        ''' <summary>
        ''' This column is FK_GrupoOpcaoDisciplinar, ending in "Disciplinar", while
        ''' M_HabilitacoesRecorrenteDisciplinas uses FK_GrupoOpcaoDisciplina. Copy the exact name
        ''' when writing queries that cover both tables.
        ''' </summary>
        Public Shared ReadOnly Fk_GrupoOpcaoDisciplinarColumn As TableSchema.TableColumn = Schema.GetColumn("FK_GrupoOpcaoDisciplinar")

        ''' <summary>
        ''' Lists all six columns that have properties, with literals that match the accessors.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_MatrizCurricular As String = "PK_MatrizCurricular"
            Public Shared Fk_Curso As String = "FK_Curso"
            Public Shared Fk_Disciplina As String = "FK_Disciplina"
            Public Shared Fk_GrupoOpcaoDisciplinar As String = "FK_GrupoOpcaoDisciplinar"
            Public Shared Ordem As String = "Ordem"
            Public Shared Fk_ComponenteFormacao As String = "FK_ComponenteFormacao"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_MatrizCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_MatrizCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_MatrizCurricular", value)
            End Set
        End Property

        Public Property Fk_Curso As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Curso")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Curso", value)
            End Set
        End Property

        Public Property Fk_Disciplina As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Disciplina")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Disciplina", value)
            End Set
        End Property

        Public Property Fk_GrupoOpcaoDisciplinar As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_GrupoOpcaoDisciplinar")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_GrupoOpcaoDisciplinar", value)
            End Set
        End Property

        ''' <summary>
        ''' Ordem is a plain Integer that the class neither fills in nor checks, so any ordering
        ''' among a course's rows is left to the caller.
        ''' </summary>
        Public Property Ordem As Integer
            Get
                Return GetColumnValue(Of Integer)("Ordem")
            End Get
            Set(value As Integer)
                SetColumnValue("Ordem", value)
            End Set
        End Property

        Public Property Fk_ComponenteFormacao As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ComponenteFormacao")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ComponenteFormacao", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of curriculum rows that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class MatrizCurricularCollection
        Inherits ActiveList(Of MatrizCurricular, MatrizCurricularCollection)
    End Class
End Namespace
