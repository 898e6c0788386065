Namespace DAL
    ''' <summary>A course (table C_Curso).</summary>
    Public Class Curso
        Inherits ActiveRecord(Of Curso)

        ''' <summary>
        ''' Every course read through this class comes from C_Curso, keyed on PK_Curso.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_Curso", "PK_Curso", "Recorrente")

        ''' <summary>
        ''' Must stay below Schema, because shared initialisers run in declaration order.
        ''' </summary>
        Public Shared ReadOnly Pk_CursoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Curso")

        Public NotInheritable Class Columns
            Public Shared Pk_Curso As String = "PK_Curso"
            Public Shared Nome As String = "Nome"
            Public Shared CodigoInterno As String = "CodigoInterno"
            ''' <summary>
            ''' CursoOficial is named for queries but has no typed property, so it is read only by
            ''' this string.
            ''' </summary>
            Public Shared CursoOficial As String = "CursoOficial"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Curso offers a key constructor but no column-name-and-value constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_Curso As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Curso")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Curso", value)
            End Set
        End Property

        Public Property Nome As String
            Get
                Return GetColumnValue(Of String)("Nome")
            End Get
            Set(value As String)
                SetColumnValue("Nome", value)
            End Set
        End Property

        ''' <summary>
        ''' CodigoInterno is an Integer, so any leading zeros a code might have are not kept.
        ''' </summary>
        Public Property CodigoInterno As Integer
            Get
                Return GetColumnValue(Of Integer)("CodigoInterno")
            End Get
            Set(value As Integer)
                SetColumnValue("CodigoInterno", value)
            End Set
        End Property
    End Class

    Public Class CursoCollection
        Inherits ActiveList(Of Curso, CursoCollection)
    End Class
End Namespace
