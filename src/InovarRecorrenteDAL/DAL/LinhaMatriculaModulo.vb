Namespace DAL
    ''' <summary>A module grade of an enrolment line (table M_LinhaMatriculaModulo).</summary>
    Public Class LinhaMatriculaModulo
        Inherits ActiveRecord(Of LinhaMatriculaModulo)

        ''' <summary>
        ''' Describes table M_LinhaMatriculaModulo, keyed by PK_LinhaMatriculaModulo. It stays above
        ''' the one column field read from it.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_LinhaMatriculaModulo", "PK_LinhaMatriculaModulo", "Recorrente")

        Public Shared ReadOnly Fk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatricula")

        ''' <summary>
        ''' The key PK_LinhaMatriculaModulo and Data have properties but no entry here.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_LinhaMatricula As String = "FK_LinhaMatricula"
            Public Shared Fk_Modulo As String = "FK_Modulo"
            Public Shared Nota As String = "Nota"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_LinhaMatriculaModulo As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_LinhaMatriculaModulo")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_LinhaMatriculaModulo", value)
            End Set
        End Property

        Public Property Fk_LinhaMatricula As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_LinhaMatricula")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_LinhaMatricula", value)
            End Set
        End Property

        Public Property Fk_Modulo As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Modulo")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Modulo", value)
            End Set
        End Property

        ''' <summary>
        ''' Nota is a Double. Data, the last property, is a Date column that is not listed in
        ''' Columns.
        ''' </summary>
        Public Property Nota As Double
            Get
                Return GetColumnValue(Of Double)("Nota")
            End Get
            Set(value As Double)
                SetColumnValue("Nota", value)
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
    End Class

    ''' <summary>
    ''' A typed list of module grades that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class LinhaMatriculaModuloCollection
        Inherits ActiveList(Of LinhaMatriculaModulo, LinhaMatriculaModuloCollection)
    End Class
End Namespace
