Namespace DAL
    ''' <summary>A class (table M_Turma).</summary>
    Public Class Turma
        Inherits ActiveRecord(Of Turma)

        ''' <summary>
        ''' Names table M_Turma, keyed by PK_Turma. Tables.Turma repeats the same table name for
        ''' hand-written SQL.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_Turma", "PK_Turma", "Recorrente")

        ''' <summary>
        ''' Four column objects from Schema. Because shared fields initialize in textual order,
        ''' Schema must stay above them or GetColumn would be called on Nothing.
        ''' </summary>
        Public Shared ReadOnly Pk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Turma")
        Public Shared ReadOnly AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("AnoLectivo")
        Public Shared ReadOnly DesignacaoColumn As TableSchema.TableColumn = Schema.GetColumn("Designacao")
        Public Shared ReadOnly Fk_AnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Ano")

        ''' <summary>
        ''' The same four names as the column objects above, as strings. FK_ProfessorDirectorTurma
        ''' and Global are named only in their accessors.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_Turma As String = "PK_Turma"
            Public Shared AnoLectivo As String = "AnoLectivo"
            Public Shared Designacao As String = "Designacao"
            Public Shared Fk_Ano As String = "FK_Ano"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Forwards the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' Reads and writes PK_Turma, the key column declared in Schema. It is also the column that
        ''' FK_Turma refers to in ProfessorSumario and RegistoDisciplinar.
        ''' </summary>
        Public Property Pk_Turma As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Turma")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Turma", value)
            End Set
        End Property

        Public Property Designacao As String
            Get
                Return GetColumnValue(Of String)("Designacao")
            End Get
            Set(value As String)
                SetColumnValue("Designacao", value)
            End Set
        End Property

        ''' <summary>
        ''' Stored as an Integer, not a date or a text label, and exposed through AnoLectivoColumn
        ''' and Columns.AnoLectivo as well.
        ''' </summary>
        Public Property AnoLectivo As Integer
            Get
                Return GetColumnValue(Of Integer)("AnoLectivo")
            End Get
            Set(value As Integer)
                SetColumnValue("AnoLectivo", value)
            End Set
        End Property

        ''' <summary>
        ''' Integer link read and written under FK_Ano. It is one of the four columns with a column
        ''' object and a Columns entry.
        ''' </summary>
        Public Property Fk_Ano As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Ano")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Ano", value)
            End Set
        End Property

        ''' <summary>
        ''' Has no column object and no Columns entry, so queries filtering on it must spell
        ''' FK_ProfessorDirectorTurma out.
        ''' </summary>
        Public Property Fk_ProfessorDirectorTurma As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ProfessorDirectorTurma")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ProfessorDirectorTurma", value)
            End Set
        End Property

        ''' <summary>
        ''' Maps to the column named Global. Global is a reserved word in Visual Basic, and the
        ''' property is named GlobalX while the column name stays Global.
        ''' </summary>
        Public Property GlobalX As Boolean
            Get
                Return GetColumnValue(Of Boolean)("Global")
            End Get
            Set(value As Boolean)
                SetColumnValue("Global", value)
            End Set
        End Property
    End Class

    Public Class TurmaCollection
        Inherits ActiveList(Of Turma, TurmaCollection)
    End Class
End Namespace
