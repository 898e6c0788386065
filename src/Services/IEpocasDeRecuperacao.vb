Imports RecorrenteService.Services
Imports InovarRecorrenteDAL
Namespace Services
Public Interface IEpocasDeRecuperacao
    Function CarregaEpocasAnoLectivo(anoLectivo As Integer) As List(Of DALDTOs.DTOEpocaRecuperacao)
    Sub GravaEpocaActiva(anoLectivo As Integer, novaEpoca As DALDTOs.DTOEpocaRecuperacao)
    ''' <summary>
    ''' It takes no year and returns a DAL entity, unlike the DTO-based loader.
    ''' </summary>
    Function CarregaEpocaActiva() As DAL.EpocaRecuperacao
    ''' <summary>
    ''' Deletion is reported through a returned string.
    ''' </summary>
    Function ApagaEpoca(designacao As String, anoletivo As Integer) As String
End Interface
End Namespace
