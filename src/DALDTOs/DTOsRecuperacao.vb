Namespace DALDTOs
' Types named by the recovery-exam interfaces only; nothing builds or reads them.

Public Class DTOAvaliacaoInscricoesERecuperacao
End Class

Public Class DTOEpocaRecuperacao
End Class

Public Class DTOExameCalendario
End Class

Public Class DTOInscricaoAlunoExame
End Class
End Namespace
