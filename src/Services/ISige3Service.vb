Imports InovarMais.Core
Namespace Services
Public Interface ISige3Service
    ''' <summary>
    ''' Every member takes the web-service url first. The write members also carry Utilizador and
    ''' EnderecoIP. CreateUsers works over a list of classes, while CreateUser handles one class and
    ''' student pair.
    ''' </summary>
    Function CreateUsers(ByVal url As String, ByVal ListaT As List(Of DALDTOs.DTOTurmaNew), ExportarEscaloesSase As Boolean, IDEscola As Integer, AnoLectivo As Integer, DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, Utilizador As String, EnderecoIP As String) As Integer
    Function CreateUser(ByVal url As String, PKTurma As Integer, PKALuno As Integer, IDEscola As Integer, AnoLectivo As Integer, DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, Utilizador As String, EnderecoIP As String) As Integer
    Function ColocaAlunosSemTurma(ByVal url As String, AnoLectivo As Integer, Utilizador As String, EnderecoIP As String) As Boolean
    ''' <summary>
    ''' This is the only member that takes just the url and performs no writes.
    ''' </summary>
    Function VerificaLigacaoWebServiceSigeOK(ByVal url As String) As Boolean
End Interface
End Namespace
