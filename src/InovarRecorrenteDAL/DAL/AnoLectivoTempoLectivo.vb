Namespace DAL
    ''' <summary>A lesson period of a school year with its times (table C_AnoLectivoTempoLectivo).</summary>
    Public Class AnoLectivoTempoLectivo
        Inherits ActiveRecord(Of AnoLectivoTempoLectivo)

        Public Shared ReadOnly Schema As New TableSchema.Table("C_AnoLectivoTempoLectivo", "PK_AnoLectivoTempoLectivo", "Recorrente")

        ''' <summary>
        ''' This field and the next depend on Schema already being set, so they must stay declared
        ''' after it.
        ''' </summary>
        Public Shared ReadOnly Pk_AnoLectivoTempoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_AnoLectivoTempoLectivo")
        Public Shared ReadOnly Fk_AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_AnoLectivo")

        ''' <summary>
        ''' Columns lists all five mapped names, including Fk_AnoLectivo, which has a TableColumn
        ''' field but no typed property.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_AnoLectivoTempoLectivo As String = "PK_AnoLectivoTempoLectivo"
            Public Shared Tempo As String = "Tempo"
            Public Shared HoraInicio As String = "HoraInicio"
            Public Shared HoraTermo As String = "HoraTermo"
            Public Shared Fk_AnoLectivo As String = "FK_AnoLectivo"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The key is typed Object, so the base class, not this class, decides which key types it
        ''' accepts.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Tempo As Integer
            Get
                Return GetColumnValue(Of Integer)("Tempo")
            End Get
            Set(value As Integer)
                SetColumnValue("Tempo", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter reports presence through HasColumnValue. The setter acts only on False,
        ''' writing DBNull.Value to clear Tempo, and assigning True is ignored. For example, setting
        ''' TempoHasValue to False and then to True leaves the column as DBNull; to give it a value,
        ''' assign Tempo itself.
        ''' </summary>
        Public Property TempoHasValue As Boolean
            Get
                Return HasColumnValue("Tempo")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("Tempo", DBNull.Value)
            End Set
        End Property

        ''' <summary>
        ''' HoraInicio and HoraTermo are plain text, so their format is whatever callers write;
        ''' nothing here parses or compares the two times.
        ''' </summary>
        Public Property HoraInicio As String
            Get
                Return GetColumnValue(Of String)("HoraInicio")
            End Get
            Set(value As String)
                SetColumnValue("HoraInicio", value)
            End Set
        End Property

        Public Property HoraTermo As String
            Get
                Return GetColumnValue(Of String)("HoraTermo")
            End Get
            Set(value As String)
                SetColumnValue("HoraTermo", value)
            End Set
        End Property
    End Class

    Public Class AnoLectivoTempoLectivoCollection
        Inherits ActiveList(Of AnoLectivoTempoLectivo, AnoLectivoTempoLectivoCollection)
    End Class
End Namespace
