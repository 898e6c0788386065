Namespace DAL
    ''' <summary>A shift of a subject offered to a class (table M_OfertaTurno).</summary>
    Public Class OfertaTurno
        Inherits ActiveRecord(Of OfertaTurno)

        Public Shared ReadOnly Schema As New TableSchema.Table("M_OfertaTurno", "PK_OfertaTurno", "Recorrente")

        ''' <summary>
        ''' Column objects taken from Schema. Because shared fields initialize in the order written,
        ''' Schema must stay above them.
        ''' </summary>
        Public Shared ReadOnly Pk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_OfertaTurno")
        Public Shared ReadOnly Fk_OfertaCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaCurricular")
        Public Shared ReadOnly NumeroColumn As TableSchema.TableColumn = Schema.GetColumn("Numero")

        ''' <summary>
        ''' The three names here match the three column objects above one for one. Keep both lists
        ''' and the accessors in step when a column changes.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_OfertaTurno As String = "PK_OfertaTurno"
            Public Shared Fk_OfertaCurricular As String = "FK_OfertaCurricular"
            Public Shared Numero As String = "Numero"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Hands the key value to the ActiveRecord base constructor unchanged.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' Links this shift to its row in M_OfertaCurricular, read and written under the name
        ''' FK_OfertaCurricular. That is the same string held in Columns.Fk_OfertaCurricular.
        ''' </summary>
        Public Property Fk_OfertaCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_OfertaCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_OfertaCurricular", value)
            End Set
        End Property

        ''' <summary>
        ''' An Integer read and written under the column name Numero. Nothing in this class limits
        ''' its range or checks it for uniqueness within an offer.
        ''' </summary>
        Public Property Numero As Integer
            Get
                Return GetColumnValue(Of Integer)("Numero")
            End Get
            Set(value As Integer)
                SetColumnValue("Numero", value)
            End Set
        End Property
    End Class

    Public Class OfertaTurnoCollection
        Inherits ActiveList(Of OfertaTurno, OfertaTurnoCollection)
    End Class
End Namespace
