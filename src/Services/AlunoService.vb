Imports InovarRecorrenteDAL

Namespace Services
''' <summary>
''' A student's data kept in the identification database.
''' </summary>
Public Class AlunoService

    ''' <summary>The student's identification row (I_IdentAluno); an empty new record when there is none.</summary>
    Public Function LerIdentificacao(ByVal idAluno As Integer) As DALIDENT.IdentAluno
        Return New DALIDENT.IdentAluno(idAluno)
    End Function

End Class
End Namespace
