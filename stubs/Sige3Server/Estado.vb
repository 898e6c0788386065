' Stands in for the outside Sige3ws36 web service: what the stand-in holds in memory. Each entity
' is kept as an XElement named after its proxy type (WSAno, WSTurma, ...) with one child per field;
' the links between users and groups, tiers and classes are kept beside them.
Public Class Estado

    ''' <summary>
    ''' Fields of each type in the proxy's order (WSBase's ID and ExternalID first). Replies are
    ''' written in this order, because the client reads ordered elements.
    ''' </summary>
    Public Shared ReadOnly Campos As New Dictionary(Of String, String()) From {
        {"WSAno", {"ID", "ExternalID", "Nome"}},
        {"WSCiclo", {"ID", "ExternalID", "Nome"}},
        {"WSRegimeEnsino", {"ID", "ExternalID", "Nome"}},
        {"WSEscalao", {"ID", "ExternalID", "Nome"}},
        {"WSUtilizadorGrupo", {"ID", "ExternalID", "Tipo"}},
        {"WSEstablecimento", {"ID", "ExternalID", "IDMISI"}},
        {"WSTurma", {"ID", "ExternalID", "Nome", "Ano", "Ciclo", "Regime", "EstablecimentoID"}},
        {"WSUtilizador", {"ID", "ExternalID", "Nome", "Processo", "DataNascimento", "NContribuinte", "Sexo", "Morada",
                          "SaidaLivre", "SaidaUltimoTempo", "SaidaIntervalos", "SaidaAcompanhado", "SaidaFuros",
                          "AutorizaSaidaAlmoco", "EstablecimentoID"}}}

    ''' <summary>
    ''' Members of WSTurma that hold a whole entity, and that entity's type.
    ''' </summary>
    Public Shared ReadOnly Aninhados As New Dictionary(Of String, String) From {
        {"Ano", "WSAno"}, {"Ciclo", "WSCiclo"}, {"Regime", "WSRegimeEnsino"}}

    Private ReadOnly Entidades As New Dictionary(Of String, List(Of XElement))
    Private ReadOnly GruposUtilizador As New List(Of Long())
    Private ReadOnly EscalaoUtilizador As New Dictionary(Of Long, Long)
    Private ReadOnly TurmasUtilizador As New List(Of Long())
    Private ReadOnly Chamadas As New List(Of String)

    ''' <summary>
    ''' Loads the starting catalogues: every element under the seed's root is one entity, named as
    ''' its proxy type, with its fields as attributes. An entity without ID gets the next free one.
    ''' </summary>
    Public Sub New(ficheiroSemente As String)
        For Each tipo In Campos.Keys
            Entidades(tipo) = New List(Of XElement)
        Next
        For Each e In XDocument.Load(ficheiroSemente).Root.Elements()
            Dim tipo = e.Name.LocalName
            If Not Campos.ContainsKey(tipo) Then Throw New InvalidDataException("Unknown type in seed file: " & tipo)
            Dim entidade As New XElement(tipo, e.Attributes().Select(Function(a) New XElement(a.Name.LocalName, a.Value)))
            If entidade.Element("ID") Is Nothing Then entidade.AddFirst(New XElement("ID", NovoID(tipo)))
            Entidades(tipo).Add(entidade)
        Next
    End Sub

    Public Sub RegistaChamada(operacao As String)
        Chamadas.Add(operacao)
    End Sub

    Public Function Lista(tipo As String) As List(Of XElement)
        Return Entidades(tipo)
    End Function

    Public Function Procura(tipo As String, id As Long) As XElement
        Return Entidades(tipo).FirstOrDefault(Function(e) IdDe(e) = id)
    End Function

    Public Shared Function IdDe(e As XElement) As Long
        Return CLng(e.Element("ID"))
    End Function

    Private Function NovoID(tipo As String) As Long
        Return If(Entidades(tipo).Count = 0, 1, Entidades(tipo).Max(Function(e) IdDe(e)) + 1)
    End Function

    ''' <summary>
    ''' A copy of what the client sent, without namespaces, so it can be stored and compared.
    ''' </summary>
    Public Shared Function Limpo(e As XElement) As XElement
        If Not e.HasElements Then Return New XElement(e.Name.LocalName, e.Value)
        Return New XElement(e.Name.LocalName, e.Elements().Select(Function(x) Limpo(x)))
    End Function

    Private Shared Sub PoeCampo(e As XElement, campo As String, valor As Object)
        If e.Element(campo) Is Nothing Then e.Add(New XElement(campo)) ' the reply keeps the proxy order anyway
        e.Element(campo).Value = CStr(valor)
    End Sub

    ''' <summary>
    ''' Novo = True inserts under a new ID; otherwise the entity with the sent ID is replaced by what
    ''' was sent. Returns the ID, or 0 when there is nothing to update.
    ''' </summary>
    Public Function Guarda(tipo As String, enviado As XElement, novo As Boolean) As Long
        Dim entidade = Limpo(enviado)
        entidade.Name = tipo
        If novo Then
            Dim id = NovoID(tipo)
            PoeCampo(entidade, "ID", id)
            Entidades(tipo).Add(entidade)
            Return id
        End If
        Dim existente = Procura(tipo, IdDe(entidade))
        If existente Is Nothing Then Return 0
        Entidades(tipo)(Entidades(tipo).IndexOf(existente)) = entidade
        Return IdDe(entidade)
    End Function

    ''' <summary>
    ''' Saves a user: updates the one with the same (non-empty) ExternalID, else the one with the same
    ''' Processo, else inserts a new one. Returns the user's ID.
    ''' </summary>
    Public Function GuardaUtilizador(enviado As XElement) As Long
        Dim u = Limpo(enviado)
        Dim externo = CStr(u.Element("ExternalID"))
        Dim processo = CStr(u.Element("Processo"))
        Dim existente = Entidades("WSUtilizador").FirstOrDefault(Function(e) Not String.IsNullOrEmpty(externo) AndAlso CStr(e.Element("ExternalID")) = externo)
        If existente Is Nothing Then existente = Entidades("WSUtilizador").FirstOrDefault(Function(e) processo IsNot Nothing AndAlso CStr(e.Element("Processo")) = processo)
        If existente Is Nothing Then Return Guarda("WSUtilizador", u, True)
        PoeCampo(u, "ID", IdDe(existente))
        Return Guarda("WSUtilizador", u, False)
    End Function

    ''' <summary>
    ''' Sets the ExternalID of the user with this Processo; False when there is none.
    ''' </summary>
    Public Function ActualizaChave(processo As Long, externo As String) As Boolean
        Dim u = Entidades("WSUtilizador").FirstOrDefault(Function(e) CStr(e.Element("Processo")) = CStr(processo))
        If u Is Nothing Then Return False
        PoeCampo(u, "ExternalID", externo)
        Return True
    End Function

    Public Function AdicionaGrupo(utilizadorID As Long, grupoID As Long) As Boolean
        If Procura("WSUtilizador", utilizadorID) Is Nothing OrElse Procura("WSUtilizadorGrupo", grupoID) Is Nothing Then Return False
        If Not GruposUtilizador.Any(Function(l) l(0) = utilizadorID AndAlso l(1) = grupoID) Then GruposUtilizador.Add({utilizadorID, grupoID})
        Return True
    End Function

    Public Function PoeEscalao(utilizadorID As Long, escalaoID As Long) As Boolean
        If Procura("WSUtilizador", utilizadorID) Is Nothing OrElse Procura("WSEscalao", escalaoID) Is Nothing Then Return False
        EscalaoUtilizador(utilizadorID) = escalaoID
        Return True
    End Function

    Public Function AdicionaTurma(utilizadorID As Long, turmaID As Long) As Boolean
        If Procura("WSUtilizador", utilizadorID) Is Nothing OrElse Procura("WSTurma", turmaID) Is Nothing Then Return False
        If Not TurmasUtilizador.Any(Function(l) l(0) = utilizadorID AndAlso l(1) = turmaID) Then TurmasUtilizador.Add({utilizadorID, turmaID})
        Return True
    End Function

    Public Function TiraTodosDasTurmas() As Boolean
        TurmasUtilizador.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Everything held, for tests: the entities as stored, one element per link, then the
    ''' operations called in order.
    ''' </summary>
    Public Function Dump() As XElement
        Return New XElement("Estado",
            Entidades.Values.SelectMany(Function(l) l),
            GruposUtilizador.Select(Function(l) New XElement("GrupoUtilizador", New XAttribute("UtilizadorID", l(0)), New XAttribute("GrupoID", l(1)))),
            EscalaoUtilizador.Select(Function(p) New XElement("EscalaoUtilizador", New XAttribute("UtilizadorID", p.Key), New XAttribute("EscalaoID", p.Value))),
            TurmasUtilizador.Select(Function(l) New XElement("TurmaUtilizador", New XAttribute("UtilizadorID", l(0)), New XAttribute("TurmaID", l(1)))),
            Chamadas.Select(Function(c) New XElement("Chamada", c)))
    End Function

End Class
