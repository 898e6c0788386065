' Carries escalão data between layers as plain property bags with no behaviour beyond storing
' fields. DTOConfigEscalaoSIGE3 holds one configuration key and one normal escalão, and owns a
' list of DTOEquivaEscalaoSIGE3 entries. Each entry pairs a SIGE escalão with an Inovar escalão
' name. Neither class has a parameterless constructor, so every instance is built in one step with
' all values supplied.
Namespace DALDTOs
Public Class DTOConfigEscalaoSIGE3
    Private _PK_ConfigSige As Integer
    Private _PK_EscalaoSIGENormal As Integer
    Private _Nome_EscalaoSIGENormal As String
    ''' <summary>
    ''' Holds the equivalence entries for this configuration. It is Nothing when the constructor
    ''' receives Nothing, so readers should check before iterating.
    ''' </summary>
    Private _Lista_Escaloes As List(Of DTOEquivaEscalaoSIGE3)

    Public Property PK_ConfigSige() As Integer
        Get
            Return _PK_ConfigSige
        End Get
        Set(value As Integer)
            _PK_ConfigSige = value
        End Set
    End Property
    Public Property PK_EscalaoSIGENormal() As Integer
        Get
            Return _PK_EscalaoSIGENormal
        End Get
        Set(value As Integer)
            _PK_EscalaoSIGENormal = value
        End Set
    End Property
    Public Property Nome_EscalaoSIGENormal() As String
        Get
            Return _Nome_EscalaoSIGENormal
        End Get
        Set(value As String)
            _Nome_EscalaoSIGENormal = value
        End Set
    End Property

    Public Property Lista_Escaloes() As List(Of DTOEquivaEscalaoSIGE3)
        Get
            Return _Lista_Escaloes
        End Get
        Set(value As List(Of DTOEquivaEscalaoSIGE3))
            _Lista_Escaloes = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the list reference as given rather than copying it, so items later added to or removed
    ''' from the caller's list also show up here.
    ''' </summary>
    Public Sub New(ByVal PKConfigSige As Integer, ByVal PKEscalaoSIGENormal As Integer, ByVal NomeEscalaoSIGENormal As String, ByVal ListaEscaloes As List(Of DTOEquivaEscalaoSIGE3))

        _PK_ConfigSige = PKConfigSige
        _PK_EscalaoSIGENormal = PKEscalaoSIGENormal
        _Nome_EscalaoSIGENormal = NomeEscalaoSIGENormal
        _Lista_Escaloes = ListaEscaloes

    End Sub
End Class
''' <summary>
''' One equivalence row, identified by its own PK_EquivEscaloes, that links a SIGE escalão key and
''' name to the matching Inovar name.
''' </summary>
Public Class DTOEquivaEscalaoSIGE3
    Private _PK_EquivEscaloes As Integer
    Private _PK_EscalaoSIGE As Integer
    Private _Nome_EscalaoSIGE As String
    Private _Nome_EscalaoInovar As String

    Public Property PK_EquivEscaloes() As Integer
        Get
            Return _PK_EquivEscaloes
        End Get
        Set(value As Integer)
            _PK_EquivEscaloes = value
        End Set
    End Property
    Public Property PK_EscalaoSIGE() As Integer
        Get
            Return _PK_EscalaoSIGE
        End Get
        Set(value As Integer)
            _PK_EscalaoSIGE = value
        End Set
    End Property
    Public Property Nome_EscalaoSIGE() As String
        Get
            Return _Nome_EscalaoSIGE
        End Get
        Set(value As String)
            _Nome_EscalaoSIGE = value
        End Set
    End Property
    Public Property Nome_EscalaoInovar() As String
        Get
            Return _Nome_EscalaoInovar
        End Get
        Set(value As String)
            _Nome_EscalaoInovar = value
        End Set
    End Property

    Public Sub New(ByVal PKEquivEscaloes As Integer, ByVal PKEscalaoSIGE As Integer, ByVal NomeEscalaoSIGE As String, ByVal NomeEscalaoInovar As String)
        _PK_EquivEscaloes = PKEquivEscaloes
        _PK_EscalaoSIGE = PKEscalaoSIGE
        _Nome_EscalaoSIGE = NomeEscalaoSIGE
        _Nome_EscalaoInovar = NomeEscalaoInovar

    End Sub

End Class
End Namespace
