Namespace Services
Public Interface IInscricoesEpocaRecup
    ''' <summary>
    ''' Results are scoped by epoch name, year and period.
    ''' </summary>
    Function DaIncricoesExames(nomeEpoca As String, ano As Integer, periodo As Integer) As List(Of DALDTOs.DTOInscricaoAlunoExame)
    Function VerificaSeProcessoValido(proc As Integer) As Boolean
    ''' <summary>
    ''' It builds a DTO for one process number and school year, separate from GuardaInscricao, which
    ''' persists one.
    ''' </summary>
    Function ConstroiObjectoTemporarioParaAluno(proc As Integer, anoLectivo As Integer) As DALDTOs.DTOInscricaoAlunoExame
    Sub GuardaInscricao(inscricao As DALDTOs.DTOInscricaoAlunoExame, nomeEpoca As String, ano As Integer)
End Interface
End Namespace
