Namespace DAL
    ''' <summary>A lesson of a class's timetable on one date (table M_HorarioDatas).</summary>
    Public Class HorarioData
        Inherits ActiveRecord(Of HorarioData)

        ''' <summary>
        ''' Describes table M_HorarioDatas, keyed by PK_HorarioDatas. It must stay above the four
        ''' column fields, which are read from it during shared initialisation.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_HorarioDatas", "PK_HorarioDatas", "Recorrente")

        ''' <summary>
        ''' There is one TableColumn field for each of the four link columns. Data and TempoLectivo
        ''' get none and are reached by name.
        ''' </summary>
        Public Shared ReadOnly Fk_OfertaCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaCurricular")
        Public Shared ReadOnly Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
        Public Shared ReadOnly Fk_SalaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Sala")
        Public Shared ReadOnly Fk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Turma")

        ''' <summary>
        ''' Lists every property's column plus the key PK_HorarioDatas, which has no property of its
        ''' own.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_HorarioDatas As String = "PK_HorarioDatas"
            Public Shared Data As String = "Data"
            Public Shared TempoLectivo As String = "TempoLectivo"
            Public Shared Fk_OfertaTurno As String = "FK_OfertaTurno"
            Public Shared Fk_OfertaCurricular As String = "FK_OfertaCurricular"
            Public Shared Fk_Sala As String = "FK_Sala"
            Public Shared Fk_Turma As String = "FK_Turma"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' Passes a column name and a value to the base constructor. Columns supplies matching
        ''' names, for example New(HorarioData.Columns.Fk_Turma, turmaId).
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        ''' <summary>
        ''' Data and TempoLectivo, together with the four links, make up one lesson row. The class
        ''' places no uniqueness rule on any combination of them.
        ''' </summary>
        Public Property Data As Date
            Get
                Return GetColumnValue(Of Date)("Data")
            End Get
            Set(value As Date)
                SetColumnValue("Data", value)
            End Set
        End Property

        Public Property TempoLectivo As Integer
            Get
                Return GetColumnValue(Of Integer)("TempoLectivo")
            End Get
            Set(value As Integer)
                SetColumnValue("TempoLectivo", value)
            End Set
        End Property

        Public Property Fk_OfertaTurno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_OfertaTurno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_OfertaTurno", value)
            End Set
        End Property

        Public Property Fk_OfertaCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_OfertaCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_OfertaCurricular", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_Sala and FK_Turma are independent Integer links, so changing one leaves the other as
        ''' it was.
        ''' </summary>
        Public Property Fk_Sala As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Sala")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Sala", value)
            End Set
        End Property

        Public Property Fk_Turma As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Turma")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Turma", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of timetable rows that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class HorarioDataCollection
        Inherits ActiveList(Of HorarioData, HorarioDataCollection)
    End Class
End Namespace
