Namespace DALDTOs
''' <summary>
''' One entry of the access log: who used the program, from where, and when they entered and
''' left.
''' </summary>
Public Class DTOControloAcesso
    Public Property PK_ControloAcesso As Integer
    Public Property FK_Utilizador As Integer
    Public Property TipoUtilizador As String
    Public Property NomeUtilizador As String
    Public Property EnderecoIP As String
    ''' <summary>The entry time as text; "--" when there is none.</summary>
    Public Property DataEntrada As String
    ''' <summary>The exit time as text; "--" when there is none.</summary>
    Public Property DataSaida As String

    Public Sub New(ByVal PKControloAcesso As Integer, ByVal FKUtilizador As Integer, ByVal TipoUtilizador As String, ByVal NomeUtilizador As String, ByVal EnderecoIP As String, ByVal DataEntrada As String, ByVal DataSaida As String)
        Me.PK_ControloAcesso = PKControloAcesso
        Me.FK_Utilizador = FKUtilizador
        Me.TipoUtilizador = TipoUtilizador
        Me.NomeUtilizador = NomeUtilizador
        Me.EnderecoIP = EnderecoIP
        Me.DataEntrada = DataEntrada
        Me.DataSaida = DataSaida
    End Sub
End Class
End Namespace
