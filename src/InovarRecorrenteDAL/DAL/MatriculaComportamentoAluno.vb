Namespace DAL
    ''' <summary>A behaviour note on an enrolment (table M_MatriculaComportamentoAluno).</summary>
    Public Class MatriculaComportamentoAluno
        Inherits ActiveRecord(Of MatriculaComportamentoAluno)

        ''' <summary>
        ''' Describes table M_MatriculaComportamentoAluno, keyed by PK_MatriculaComportamentoAluno.
        ''' It must precede the five column fields read from it.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_MatriculaComportamentoAluno", "PK_MatriculaComportamentoAluno", "Recorrente")

        ''' <summary>
        ''' FK_Disciplina has a TableColumn field but no entry in Columns, while FK_Turma is in
        ''' Columns but has no TableColumn field.
        ''' </summary>
        Public Shared ReadOnly DataColumn As TableSchema.TableColumn = Schema.GetColumn("Data")
        Public Shared ReadOnly ComportamentoColumn As TableSchema.TableColumn = Schema.GetColumn("Comportamento")
        Public Shared ReadOnly Fk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Matricula")
        Public Shared ReadOnly Fk_ProfessorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Professor")
        Public Shared ReadOnly Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")

        ''' <summary>
        ''' The class has no properties, so these names are the way code reaches the columns.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Data As String = "Data"
            Public Shared Comportamento As String = "Comportamento"
            Public Shared Fk_Professor As String = "FK_Professor"
            Public Shared Fk_Matricula As String = "FK_Matricula"
            Public Shared Fk_Turma As String = "FK_Turma"
        End Class

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' A typed list of behaviour notes that declares nothing beyond its ActiveList type arguments.
    ''' </summary>
    Public Class MatriculaComportamentoAlunoCollection
        Inherits ActiveList(Of MatriculaComportamentoAluno, MatriculaComportamentoAlunoCollection)
    End Class
End Namespace
