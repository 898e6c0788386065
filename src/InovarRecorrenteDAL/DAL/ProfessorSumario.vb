Namespace DAL
    ''' <summary>A lesson summary written by a teacher (table M_ProfessorSumario).</summary>
    Public Class ProfessorSumario
        Inherits ActiveRecord(Of ProfessorSumario)

        ''' <summary>
        ''' Names table M_ProfessorSumario with primary key PK_ProfessorSumario.
        ''' Tables.ProfessorSumario holds the same table name for hand-written SQL, so a rename must
        ''' be made in both.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_ProfessorSumario", "PK_ProfessorSumario", "Recorrente")

        ''' <summary>
        ''' Built from Schema, so Schema must stay first. Shared fields initialize in textual order,
        ''' and GetColumn would otherwise run on Nothing when the type loads.
        ''' </summary>
        Public Shared ReadOnly Fk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Turma")
        Public Shared ReadOnly Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")
        Public Shared ReadOnly Fk_TempoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_TempoLectivo")

        ''' <summary>
        ''' Ten column names for queries. HoraInicio, HoraFim, SumarioAulasConjuntas and
        ''' FK_TempoLectivo are not among them, so those are named only in their accessors or, for
        ''' FK_TempoLectivo, in its column object.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_ProfessorSumario As String = "PK_ProfessorSumario"
            Public Shared DataSumario As String = "DataSumario"
            Public Shared NumeroSumario As String = "NumeroSumario"
            Public Shared DescricaoSumario As String = "DescricaoSumario"
            Public Shared DataGravacao As String = "DataGravacao"
            Public Shared Fk_DistribuicaoModulo As String = "FK_DistribuicaoModulo"
            Public Shared Fk_Professor As String = "FK_Professor"
            Public Shared Fk_OfertaTurno As String = "FK_OfertaTurno"
            Public Shared Fk_Turma As String = "FK_Turma"
            Public Shared Fk_Disciplina As String = "FK_Disciplina"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Primary key value, read and written under PK_ProfessorSumario, the same key column
        ''' passed to Schema.
        ''' </summary>
        Public Property Pk_ProfessorSumario As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_ProfessorSumario")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_ProfessorSumario", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_Turma is exposed three ways: as this property, as Fk_TurmaColumn and as
        ''' Columns.Fk_Turma. All three spell the column name separately.
        ''' </summary>
        Public Property Fk_Turma As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Turma")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Turma", value)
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

        ''' <summary>
        ''' Links the summary to a row of M_OfertaTurno, whose records expose FK_OfertaCurricular
        ''' and Numero.
        ''' </summary>
        Public Property Fk_OfertaTurno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_OfertaTurno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_OfertaTurno", value)
            End Set
        End Property

        Public Property Fk_Professor As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Professor")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Professor", value)
            End Set
        End Property

        ''' <summary>
        ''' Has a column object and this property, but no Columns entry. String-based queries must
        ''' spell FK_TempoLectivo out.
        ''' </summary>
        Public Property Fk_TempoLectivo As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_TempoLectivo")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_TempoLectivo", value)
            End Set
        End Property

        Public Property Fk_DistribuicaoModulo As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_DistribuicaoModulo")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_DistribuicaoModulo", value)
            End Set
        End Property

        ''' <summary>
        ''' An Integer stored as given. Nothing here numbers summaries automatically or keeps them
        ''' in sequence.
        ''' </summary>
        Public Property NumeroSumario As Integer
            Get
                Return GetColumnValue(Of Integer)("NumeroSumario")
            End Get
            Set(value As Integer)
                SetColumnValue("NumeroSumario", value)
            End Set
        End Property

        ''' <summary>
        ''' Date is a value type, so this property cannot report a missing date. RegistoDisciplinar
        ''' pairs its optional date with a HasValue property, but no such companion exists here.
        ''' </summary>
        Public Property DataSumario As Date
            Get
                Return GetColumnValue(Of Date)("DataSumario")
            End Get
            Set(value As Date)
                SetColumnValue("DataSumario", value)
            End Set
        End Property

        ''' <summary>
        ''' Kept separately from DataSumario, so a summary can carry one date for the lesson and
        ''' another date when it is saved. Neither is set automatically in this class.
        ''' </summary>
        Public Property DataGravacao As Date
            Get
                Return GetColumnValue(Of Date)("DataGravacao")
            End Get
            Set(value As Date)
                SetColumnValue("DataGravacao", value)
            End Set
        End Property

        Public Property DescricaoSumario As String
            Get
                Return GetColumnValue(Of String)("DescricaoSumario")
            End Get
            Set(value As String)
                SetColumnValue("DescricaoSumario", value)
            End Set
        End Property

        ''' <summary>
        ''' The time is kept as text. Nothing here parses it or checks that HoraFim comes after
        ''' HoraInicio, so callers supply the format.
        ''' </summary>
        Public Property HoraInicio As String
            Get
                Return GetColumnValue(Of String)("HoraInicio")
            End Get
            Set(value As String)
                SetColumnValue("HoraInicio", value)
            End Set
        End Property

        Public Property HoraFim As String
            Get
                Return GetColumnValue(Of String)("HoraFim")
            End Get
            Set(value As String)
                SetColumnValue("HoraFim", value)
            End Set
        End Property

        ''' <summary>
        ''' Boolean column SumarioAulasConjuntas. It is not in Columns, so queries on it must use
        ''' the literal name.
        ''' </summary>
        Public Property SumarioAulasConjuntas As Boolean
            Get
                Return GetColumnValue(Of Boolean)("SumarioAulasConjuntas")
            End Get
            Set(value As Boolean)
                SetColumnValue("SumarioAulasConjuntas", value)
            End Set
        End Property
    End Class

    Public Class ProfessorSumarioCollection
        Inherits ActiveList(Of ProfessorSumario, ProfessorSumarioCollection)
    End Class
End Namespace
