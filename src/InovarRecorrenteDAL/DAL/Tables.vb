Namespace DAL
    ''' <summary>Table names of the Recorrente database, for hand-written SQL.</summary>
    Public NotInheritable Class Tables
        ''' <summary>
        ''' Each value must equal the first argument of the matching Schema. For example, Turma here
        ''' and Turma.Schema both say M_Turma, and TempoTipoFaltum here and in its class both say
        ''' M_TempoTipoFalta, so rename both together.
        ''' </summary>
        Public Shared Disciplina As String = "C_Disciplina"
        Public Shared NomeAnoEscolar As String = "C_NomeAnoEscolar"
        Public Shared Turma As String = "M_Turma"
        Public Shared ProfessorSumario As String = "M_ProfessorSumario"
        Public Shared LinhaMatriculaFaltum As String = "M_LinhaMatriculaFalta"
        Public Shared LinhaMatricula As String = "M_LinhaMatricula"
        Public Shared TempoTipoFaltum As String = "M_TempoTipoFalta"
    End Class
End Namespace
