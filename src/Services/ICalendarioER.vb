Imports InovarRecorrenteDAL
Namespace Services
Public Interface ICalendarioER
    Function CarregaExamesDaEpoca(nomeEpoca As String, ano As Integer) As List(Of DALDTOs.DTOExameCalendario)
    Sub GuardaAlteracoesExame(nomeDisciplina As String, exame As DALDTOs.DTOExameCalendario, nomeEpoca As String, ano As Integer)
    ''' <summary>
    ''' It takes no epoch or year, so it is not scoped the way the other members are.
    ''' </summary>
    Sub ApagaExamesSemInscricoes()
    ''' <summary>
    ''' The new module ids arrive as one string, and a string is returned.
    ''' </summary>
    Function AlteraCodigoExame(exame As DALDTOs.DTOExameCalendario, nomeEpoca As String, ano As Integer, newIDsModulos As String) As String
    ''' <summary>
    ''' It returns student identities from DALIDENT rather than DTOs.
    ''' </summary>
    Function CarregaAlunosDoExame(nomeDisciplina As String, exame As DALDTOs.DTOExameCalendario, nomeEpoca As String, ano As Integer) As List(Of DALIDENT.IdentAluno)
End Interface
End Namespace
