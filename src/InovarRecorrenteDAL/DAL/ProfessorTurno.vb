Namespace DAL
    ''' <summary>A teacher assigned to a shift (table M_ProfessorTurno).</summary>
    Public Class ProfessorTurno
        Inherits ActiveRecord(Of ProfessorTurno)

        Public Shared ReadOnly Schema As New TableSchema.Table("M_ProfessorTurno", "PK_ProfessorTurno", "Recorrente")

        Public Shared ReadOnly Fk_ProfessorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Professor")
        Public Shared ReadOnly Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
        ''' <summary>
        ''' Three column objects drawn from Schema, which must remain declared above them because
        ''' shared fields initialize top to bottom.
        ''' </summary>
        Public Shared ReadOnly ActivoColumn As TableSchema.TableColumn = Schema.GetColumn("Activo")

        ''' <summary>
        ''' Only FK_Professor and Activo are listed as strings. FK_OfertaTurno is available only as
        ''' Fk_OfertaTurnoColumn, and the class has no typed properties at all.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Professor As String = "FK_Professor"
            Public Shared Activo As String = "Activo"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class ProfessorTurnoCollection
        Inherits ActiveList(Of ProfessorTurno, ProfessorTurnoCollection)
    End Class
End Namespace
