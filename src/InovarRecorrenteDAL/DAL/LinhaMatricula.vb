Namespace DAL
    ''' <summary>An enrolment line: one subject shift of an enrolment (table M_LinhaMatricula).</summary>
    Public Class LinhaMatricula
        Inherits ActiveRecord(Of LinhaMatricula)

        ''' <summary>
        ''' Describes table M_LinhaMatricula, keyed by PK_LinhaMatricula. The four column fields
        ''' below depend on it being initialised first.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_LinhaMatricula", "PK_LinhaMatricula", "Recorrente")

        ''' <summary>
        ''' DataSituacao is the only column that is not a key or link and still has a TableColumn
        ''' field.
        ''' </summary>
        Public Shared ReadOnly Pk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_LinhaMatricula")
        Public Shared ReadOnly Fk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Matricula")
        Public Shared ReadOnly Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
        Public Shared ReadOnly DataSituacaoColumn As TableSchema.TableColumn = Schema.GetColumn("DataSituacao")

        ''' <summary>
        ''' ClassificacaoFinal is listed but has no property. The other five entries each match a
        ''' property's literal.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_LinhaMatricula As String = "PK_LinhaMatricula"
            Public Shared Fk_Matricula As String = "FK_Matricula"
            Public Shared Fk_OfertaTurno As String = "FK_OfertaTurno"
            Public Shared Fk_SituacaoMatricula As String = "FK_SituacaoMatricula"
            Public Shared ClassificacaoFinal As String = "ClassificacaoFinal"
            Public Shared DataSituacao As String = "DataSituacao"
        End Class

        ''' <summary>
        ''' The only constructor: this class has no keyed constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Pk_LinhaMatricula As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_LinhaMatricula")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_LinhaMatricula", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_Matricula links the line to its enrolment row. Fk_MatriculaColumn above exposes the
        ''' same column as a TableColumn.
        ''' </summary>
        Public Property Fk_Matricula As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Matricula")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Matricula", value)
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

        ''' <summary>
        ''' FK_SituacaoMatricula and DataSituacao are separate columns. Setting one leaves the other
        ''' unchanged, so a caller that changes the situation must set the date itself.
        ''' </summary>
        Public Property Fk_SituacaoMatricula As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_SituacaoMatricula")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_SituacaoMatricula", value)
            End Set
        End Property

        Public Property DataSituacao As Date
            Get
                Return GetColumnValue(Of Date)("DataSituacao")
            End Get
            Set(value As Date)
                SetColumnValue("DataSituacao", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A typed list of enrolment lines that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class LinhaMatriculaCollection
        Inherits ActiveList(Of LinhaMatricula, LinhaMatriculaCollection)
    End Class
End Namespace
