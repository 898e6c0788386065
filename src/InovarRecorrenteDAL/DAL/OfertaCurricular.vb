Namespace DAL
    ''' <summary>A curriculum subject offered to a class (table M_OfertaCurricular).</summary>
    Public Class OfertaCurricular
        Inherits ActiveRecord(Of OfertaCurricular)

        Public Shared ReadOnly Schema As New TableSchema.Table("M_OfertaCurricular", "PK_OfertaCurricular", "Recorrente")

        ''' <summary>
        ''' These column objects come from Schema, which is why Schema must precede them. Shared
        ''' fields initialize top to bottom, so reordering would fail when the type first loads.
        ''' </summary>
        Public Shared ReadOnly Pk_OfertaCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("PK_OfertaCurricular")
        Public Shared ReadOnly Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")
        Public Shared ReadOnly Fk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Turma")
        Public Shared ReadOnly OrdemColumn As TableSchema.TableColumn = Schema.GetColumn("Ordem")
        Public Shared ReadOnly CargaHorariaColumn As TableSchema.TableColumn = Schema.GetColumn("CargaHoraria")

        ''' <summary>
        ''' Holds the same five column names as the TableColumn fields above, as plain strings. A
        ''' column rename must be made in both places and in the accessor below.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_OfertaCurricular As String = "PK_OfertaCurricular"
            Public Shared Fk_Turma As String = "FK_Turma"
            Public Shared Fk_MatrizCurricular As String = "FK_MatrizCurricular"
            Public Shared CargaHoraria As String = "CargaHoraria"
            Public Shared Ordem As String = "Ordem"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Forwards the key value as-is to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' This is the only typed property. FK_Turma, Ordem and CargaHoraria are reachable only
        ''' through their column objects or Columns names, not as properties.
        ''' </summary>
        Public Property Fk_MatrizCurricular As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_MatrizCurricular", value)
            End Set
        End Property
    End Class

    Public Class OfertaCurricularCollection
        Inherits ActiveList(Of OfertaCurricular, OfertaCurricularCollection)
    End Class
End Namespace
