' Stands in for the outside Sige3ws36 web service, which can't be had here. A SOAP 1.1 server on
' 127.0.0.1 that answers the operations the library's export jobs call, keeping what it is sent
' in memory and answering from that.
'
'   mono Sige3Server.exe <port> <seedfile>
'
' POST (any path): a SOAP 1.1 call, dispatched on the first element of the body.
' GET /state: XML of everything held (see Estado.Dump).
' GET or POST /reset: forget everything sent and start again from the seed file.
Module Program

    ReadOnly Tns As XNamespace = "http://tempuri.org/"
    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    Private ficheiroSemente As String
    Private dados As Estado

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: mono Sige3Server.exe <port> <seedfile>")
            Return 2
        End If
        ficheiroSemente = args(1)
        dados = New Estado(ficheiroSemente)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & CInt(args(0)) & "/")
        listener.Start()
        Console.WriteLine("Sige3Server listening on http://127.0.0.1:" & CInt(args(0)) & "/")
        Do
            Dim ctx = listener.GetContext()
            Try
                Atende(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            Finally
                ctx.Response.Close()
            End Try
        Loop
    End Function

    Private Sub Atende(ctx As HttpListenerContext)
        Dim caminho = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
        If ctx.Request.HttpMethod = "GET" AndAlso caminho = "/state" Then
            Escreve(ctx, 200, dados.Dump())
        ElseIf caminho = "/reset" Then
            dados = New Estado(ficheiroSemente)
            Escreve(ctx, 200, dados.Dump())
        ElseIf ctx.Request.HttpMethod = "POST" Then
            Dim corpo As XElement
            Try
                corpo = XDocument.Load(ctx.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
            Catch ex As Exception
                Escreve(ctx, 500, Envelope(Falta("Not a SOAP 1.1 request: " & ex.Message)))
                Return
            End Try
            Dim operacao = corpo.Name.LocalName
            dados.RegistaChamada(operacao)
            Try
                Escreve(ctx, 200, Envelope(New XElement(Tns + (operacao & "Response"), Executa(operacao, corpo))))
            Catch ex As Exception
                Escreve(ctx, 500, Envelope(Falta(ex.Message)))
            End Try
        Else
            ctx.Response.StatusCode = 404
        End If
    End Sub

    ''' <summary>
    ''' Runs one operation and returns the content of its OpResponse element: the OpResult
    ''' element, or Nothing when the reply is Nothing.
    ''' </summary>
    Private Function Executa(operacao As String, corpo As XElement) As XElement
        Dim p = Function(nome As String) corpo.Elements().First(Function(x) x.Name.LocalName = nome)
        Dim n = Function(nome As String) XmlConvert.ToInt64(p(nome).Value)
        Dim b = Function(nome As String) XmlConvert.ToBoolean(p(nome).Value)
        Dim resultado = Tns + (operacao & "Result")
        Select Case operacao
            Case "GetAllCiclo" : Return Lista(resultado, "WSCiclo")
            Case "GetAllAno" : Return Lista(resultado, "WSAno")
            Case "GetAllTurma" : Return Lista(resultado, "WSTurma")
            Case "GetAllEscalao" : Return Lista(resultado, "WSEscalao")
            Case "GetAllGrupo" : Return Lista(resultado, "WSUtilizadorGrupo")
            Case "GetAllRegimeEnsino" : Return Lista(resultado, "WSRegimeEnsino")
            Case "GetAllEstablecimento" : Return Lista(resultado, "WSEstablecimento")
            Case "GetCiclo" : Return Um(resultado, "WSCiclo", n("id"))
            Case "GetTurma" : Return Um(resultado, "WSTurma", n("id"))
            Case "SalvarAno" : Return Valor(resultado, dados.Guarda("WSAno", p("ano"), b("Novo")))
            Case "SalvarTurma" : Return Valor(resultado, dados.Guarda("WSTurma", p("turma"), b("Novo")))
            Case "SalvarUtilzador2" : Return Valor(resultado, dados.GuardaUtilizador(p("utilizador")))
            Case "ActualizarChaveUtilizador" : Return Simples(resultado, dados.ActualizaChave(n("processo"), p("ExternalID").Value))
            Case "AddGroupToUser" : Return Valor(resultado, dados.AdicionaGrupo(n("UtilizadorID"), n("GrupoID")))
            Case "SetEscalao" : Return Valor(resultado, dados.PoeEscalao(n("UtilizadorID"), n("EscalaoID")))
            Case "UtilizadorAdicionarTurma" : Return Valor(resultado, dados.AdicionaTurma(n("UtilizadorID"), n("TurmaID")))
            Case "PassarTodasParaSemTurma" : Return Simples(resultado, dados.TiraTodosDasTurmas())
            Case Else : Throw New NotSupportedException("Operation not supported by the stand-in: " & operacao)
        End Select
    End Function

    ''' <summary>
    ''' An entity in the proxy's member order, nested entities included, in the tempuri namespace.
    ''' </summary>
    Private Function Entidade(nome As XName, tipo As String, e As XElement) As XElement
        Dim r As New XElement(nome)
        For Each campo In Estado.Campos(tipo)
            Dim valor = e.Element(campo)
            If valor Is Nothing Then Continue For
            If Estado.Aninhados.ContainsKey(campo) Then
                r.Add(Entidade(Tns + campo, Estado.Aninhados(campo), valor))
            Else
                r.Add(New XElement(Tns + campo, valor.Value))
            End If
        Next
        Return r
    End Function

    Private Function Lista(resultado As XName, tipo As String) As XElement
        Return New XElement(resultado, dados.Lista(tipo).Select(Function(e) Entidade(Tns + tipo, tipo, e)))
    End Function

    Private Function Um(resultado As XName, tipo As String, id As Long) As XElement
        Dim e = dados.Procura(tipo, id)
        Return If(e Is Nothing, Nothing, Entidade(resultado, tipo, e))
    End Function

    ''' <summary>
    ''' A ResultOfInt64 or ResultOfBoolean.
    ''' </summary>
    Private Function Valor(resultado As XName, v As Object) As XElement
        Return New XElement(resultado, Simples(Tns + "Value", v))
    End Function

    Private Function Simples(nome As XName, v As Object) As XElement
        If TypeOf v Is Boolean Then Return New XElement(nome, XmlConvert.ToString(CBool(v)))
        Return New XElement(nome, v)
    End Function

    Private Function Falta(mensagem As String) As XElement
        Return New XElement(Soap + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", mensagem))
    End Function

    Private Function Envelope(conteudo As XElement) As XElement
        Return New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
                            New XElement(Soap + "Body", conteudo))
    End Function

    Private Sub Escreve(ctx As HttpListenerContext, estadoHttp As Integer, xml As XElement)
        Dim bytes = New UTF8Encoding(False).GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & xml.ToString(SaveOptions.DisableFormatting))
        ctx.Response.StatusCode = estadoHttp
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

End Module
