Namespace DAL
    ''' <summary>A curricular module (table C_ModuloCurricular).</summary>
    Public Class ModuloCurricular
        Inherits ActiveRecord(Of ModuloCurricular)

        ''' <summary>
        ''' Schema gives the table name C_ModuloCurricular and its primary key column
        ''' PK_ModuloCurricular. The third argument, Recorrente, is the same for every record class
        ''' in this folder.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_ModuloCurricular", "PK_ModuloCurricular", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Columns holds only the key column name. Numero, Codigo and Designacao are reached
            ''' only through the literal names inside their accessors, so renaming one of those
            ''' columns means editing its getter and setter.
            ''' </summary>
            Public Shared Pk_ModuloCurricular As String = "PK_ModuloCurricular"
        End Class

        ''' <summary>
        ''' This is the only constructor. Unlike most records here, this class has no overload that
        ''' takes a key value.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Pk_ModuloCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_ModuloCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_ModuloCurricular", value)
            End Set
        End Property

        Public Property Numero As Integer
            Get
                Return GetColumnValue(Of Integer)("Numero")
            End Get
            Set(value As Integer)
                SetColumnValue("Numero", value)
            End Set
        End Property

        Public Property Codigo As String
            Get
                Return GetColumnValue(Of String)("Codigo")
            End Get
            Set(value As String)
                SetColumnValue("Codigo", value)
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
    End Class

    ''' <summary>
    ''' Adds no members. It passes its own type as the second type argument of ActiveList, the same
    ''' pattern every collection in this folder uses.
    ''' </summary>
    Public Class ModuloCurricularCollection
        Inherits ActiveList(Of ModuloCurricular, ModuloCurricularCollection)
    End Class
End Namespace
