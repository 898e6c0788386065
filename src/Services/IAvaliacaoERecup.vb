Imports InovarMais.Core
Namespace Services
Public Interface IAvaliacaoERecup

    ''' <summary>
    ''' Rows are selected by discipline, module, epoch name and year. The save methods below take
    ''' the same four keys plus one inscription DTO.
    ''' </summary>
    Function CarregaAlunosMatriculadosExame(disciplina As String, modulo As String, nomeEpoca As String, ano As Integer) As List(Of DALDTOs.DTOAvaliacaoInscricoesERecuperacao)

    Sub GuardaAvaliacoes(disciplina As String, modulo As String, nomeEpoca As String, ano As Integer, inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao)

    Sub ActualizarNotasHabilitacoes(nomeEpoca As String, ano As Integer)

    ''' <summary>
    ''' This is the only member that also takes a group id.
    ''' </summary>
    Sub ActualizaExameNaInscricao(disciplina As String, modulo As String, nomeEpoca As String, ano As Integer, inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao, idGrupo As Integer)

    Sub GuardaClassificacaoFinal(disciplina As String, modulo As String, nomeEpoca As String, ano As Integer, inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao)

    ''' <summary>
    ''' Unlike the per-module loader, this is keyed only by epoch and year and returns a raw
    ''' DataTable.
    ''' </summary>
    Function CarregaAlunosMatriculadosEpoca(nomeEpoca As String, ano As Integer) As DataTable

End Interface
End Namespace
