Namespace DAL
    ''' <summary>A school year with its period dates (table C_AnoLectivo).</summary>
    Public Class AnoLectivo
        Inherits ActiveRecord(Of AnoLectivo)

        ''' <summary>
        ''' The third argument, "Recorrente", is the same in every table of this DAL.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_AnoLectivo", "PK_AnoLectivo", "Recorrente")

        ''' <summary>
        ''' Schema.GetColumn runs during shared initialisation, and Visual Basic runs shared
        ''' initialisers in declaration order; moved above Schema, this line would find Schema still
        ''' Nothing and type initialisation would fail.
        ''' </summary>
        Public Shared ReadOnly Pk_AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_AnoLectivo")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Ano is named here but has no typed property, so it is reached only by this string.
            ''' </summary>
            Public Shared Ano As String = "Ano"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' AnoLectivo can be built from a column name and value, but it has no key-only
        ''' constructor.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Pk_AnoLectivo As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_AnoLectivo")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_AnoLectivo", value)
            End Set
        End Property

        ''' <summary>
        ''' The period dates are Date, a value type, so none of these properties can hand back
        ''' Nothing for an unset date.
        ''' </summary>
        Public Property P2DataInicio As Date
            Get
                Return GetColumnValue(Of Date)("P2DataInicio")
            End Get
            Set(value As Date)
                SetColumnValue("P2DataInicio", value)
            End Set
        End Property

        Public Property P3DataInicio As Date
            Get
                Return GetColumnValue(Of Date)("P3DataInicio")
            End Get
            Set(value As Date)
                SetColumnValue("P3DataInicio", value)
            End Set
        End Property

        Public Property P3DataFim As Date
            Get
                Return GetColumnValue(Of Date)("P3DataFim")
            End Get
            Set(value As Date)
                SetColumnValue("P3DataFim", value)
            End Set
        End Property
    End Class

    Public Class AnoLectivoCollection
        Inherits ActiveList(Of AnoLectivo, AnoLectivoCollection)
    End Class
End Namespace
