Namespace DAL
    ''' <summary>A school's disciplinary reason catalogue entry (table C_MotivoDisciplinar).</summary>
    Public Class MotivoDisciplinar
        Inherits ActiveRecord(Of MotivoDisciplinar)

        ''' <summary>
        ''' Names table C_MotivoDisciplinar, keyed by PK_MotivoDisciplinar. PenaDisciplinar uses the
        ''' same layout against its own table.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_MotivoDisciplinar", "PK_MotivoDisciplinar", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Lists FK_Escola and Codigo for use in queries. Descricao is reached only through the
            ''' literal name in its property, so a column rename has to be made there as well.
            ''' </summary>
            Public Shared Fk_Escola As String = "FK_Escola"
            Public Shared Codigo As String = "Codigo"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor. This is the only
        ''' way, in this class, to tie a new instance to an existing PK_MotivoDisciplinar.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' FK_Escola links each entry to a school. Together with Codigo, it is one of the two names
        ''' the Columns class exposes for filtering.
        ''' </summary>
        Public Property Fk_Escola As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Escola")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Escola", value)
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

        Public Property Descricao As String
            Get
                Return GetColumnValue(Of String)("Descricao")
            End Get
            Set(value As String)
                SetColumnValue("Descricao", value)
            End Set
        End Property
    End Class

    Public Class MotivoDisciplinarCollection
        Inherits ActiveList(Of MotivoDisciplinar, MotivoDisciplinarCollection)
    End Class
End Namespace
