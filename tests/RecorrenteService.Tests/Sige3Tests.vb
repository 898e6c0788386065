''' <summary>
''' Starts the Sige3Server stand-in (stubs/Sige3Server, built with the solution) on a free local port for the export
''' tests and stops it at the end.
''' </summary>
Public Class Sige3ServerFixture
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly _server As Process

    Public Sub New()
        ' The parent folder's name is used as the build configuration. For example, a path ending
        ' in bin\Debug\net48 gives "Debug", so the server built in the same configuration is the
        ' one launched.
        Dim pasta = IO.Path.GetDirectoryName(GetType(Sige3ServerFixture).Assembly.Location)
        Dim configuracao = New IO.DirectoryInfo(pasta).Parent.Name
        Dim raiz = New IO.DirectoryInfo(pasta)
        ' Climbs parent folders from the test assembly's folder until it reaches the one that
        ' holds RecorrenteService.sln, where the stubs folder is expected.
        Do Until IO.File.Exists(IO.Path.Combine(raiz.FullName, "RecorrenteService.sln"))
            raiz = raiz.Parent
        Loop
        Dim stub = IO.Path.Combine(raiz.FullName, "stubs", "Sige3Server")
        ' The port is picked here and handed to the server on its command line, so Url is known
        ' before the process starts.
        Url = UrlLivre()
        Dim porta = New Uri(Url).Port
        Dim exe = IO.Path.Combine(stub, "bin", configuracao, "net48", "Sige3Server.exe")
        ' Runs the current process's own executable with three arguments: the server exe, the port
        ' and the seed file. Both paths are wrapped in quotes so that spaces in them survive.
        ' UseShellExecute is False so the file name is started directly.
        _server = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
                                                     """" & exe & """ " & porta & " """ & IO.Path.Combine(stub, "seed.xml") & """") With {.UseShellExecute = False})
        ' Polls GET /state up to 100 times, 100 ms apart (about 10 seconds), and returns as soon
        ' as one reply parses. Only a WebException is retried; any other error leaves the
        ' constructor at once.
        For i = 1 To 100
            Try
                Estado()
                Return
            Catch ex As Net.WebException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Reached only when every one of the 100 attempts failed to connect.
        Throw New InvalidOperationException("Sige3Server did not start at " & Url)
    End Sub

    ''' <summary>A url on a local port at which nothing answers yet.</summary>
    Public Shared Function UrlLivre() As String
        ' Port 0 lets the system choose an unused port. The listener is stopped straight away, so
        ' the returned url points at a port where nothing answers. The probe test and the
        ' failing-run test rely on that.
        Dim escuta As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        escuta.Start()
        Dim porta = CType(escuta.LocalEndpoint, Net.IPEndPoint).Port
        escuta.Stop()
        Return "http://127.0.0.1:" & porta & "/"
    End Function

    ''' <summary>What the stand-in holds (GET /state).</summary>
    Public Function Estado() As XElement
        ' UTF-8 is set so that accented text in the XML reply is decoded correctly before parsing.
        Using c As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            Return XElement.Parse(c.DownloadString(Url & "state"))
        End Using
    End Function

    ''' <summary>Back to the seed catalogues.</summary>
    Public Sub Reinicia()
        Using c As New Net.WebClient
            ' The reply body is ignored; only the request's effect on the server matters.
            c.DownloadString(Url & "reset")
        End Using
    End Sub

    ''' <summary>
    ''' Kill is followed by WaitForExit so the process has really ended before its handle is
    ''' released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
        _server.WaitForExit()
        _server.Dispose()
    End Sub
End Class

''' <summary>
''' One fixture, and so one server process, is shared by every test in this class. Each test still
''' starts clean: the constructor resets the server, and DbTest empties the tables.
''' </summary>
Public Class Sige3Tests
    Inherits DbTest
    Implements IClassFixture(Of Sige3ServerFixture)

    Private ReadOnly _ws As Sige3ServerFixture
    Private ReadOnly _service As New Sige3Service_36()
    ' Tier equivalences: the school's "SASE 1" is the service's "Escalão POPH A" (ID 5); the normal tier is ID 1.
    Private ReadOnly _escaloes As New DTOConfigEscalaoSIGE3(1, 1, "Normal", New List(Of DTOEquivaEscalaoSIGE3) From {New DTOEquivaEscalaoSIGE3(1, 5, "Escalão POPH A", "SASE 1")})

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Reinicia and the school row run before every
    ''' test.
    ''' </summary>
    Public Sub New(ws As Sige3ServerFixture)
        _ws = ws
        _ws.Reinicia()
        Insert("Ident", "C_EscolasAgrupamento", "FK_EscolaSede", -1, "CodigoEscola", "402345")
    End Sub

    ' A class with one subject shift; returns its key and the shift in oferta.
    Private Function Turma(designacao As String, fkAno As Integer, ByRef oferta As Integer) As Integer
        Dim t = Insert("Recorrente", "M_Turma", "Designacao", designacao, "AnoLectivo", 2025, "FK_Ano", fkAno)
        ' Builds the chain M_Turma → M_OfertaCurricular → M_OfertaTurno. Only the shift key is
        ' needed for enrolments, so it goes out through oferta.
        oferta = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", t))
        Return t
    End Function

    ' A student enrolled in the shift with the given ASE tier; returns the student's key.
    Private Function Aluno(oferta As Integer, nome As String, processo As Integer, escalao As Object) As Integer
        ' The residence holds a CRLF; the first test expects it exported as "Rua A Lisboa", with
        ' the line break turned into a space.
        Dim id = Insert("Ident", "I_IdentAluno", "Nome", nome, "NumeroProcesso", processo, "Sexo", "M", "Nascimento", New Date(2008, 3, 4),
                        "NFiscal", 234567890, "Residencia", "Rua A" & vbCrLf & "Lisboa")
        Dim mat = Insert("Recorrente", "M_Matricula", "FK_Aluno", id, "EscalaoAse", escalao, "AutorizaSairLivre", True, "AutorizaSairAlmoco", False)
        Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", mat, "FK_OfertaTurno", oferta)
        Return id
    End Function

    ' The users the service holds, by name.
    Private Shared Function Utilizadores(estado As XElement) As Dictionary(Of String, XElement)
        ' ToDictionary throws on a repeated name, which also proves that a student sent twice
        ' produced only one user.
        Return estado.Elements("WSUtilizador").ToDictionary(Function(u) CStr(u.Element("Nome")))
    End Function

    ' The value (attribute valor) of the user's links of one kind, in order.
    Private Shared Function Ligacoes(estado As XElement, tipo As String, valor As String, u As XElement) As Long()
        ' Keeps the link elements whose UtilizadorID attribute equals the user's ID element, and
        ' returns the named attribute as Long, in document order.
        Return estado.Elements(tipo).Where(Function(l) CLng(l.Attribute("UtilizadorID")) = CLng(u.Element("ID"))).Select(Function(l) CLng(l.Attribute(valor))).ToArray()
    End Function

    Private Shared Function Logs() As String()
        ' Ordering by the log key gives the rows in the order they were written, each as "turma
        ' year action".
        Return Rows("Recorrente", "SELECT FK_Turma, AnoLectivo, Accao FROM M_LogSige ORDER BY PK_LogSige").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & " " & CStr(r(1)) & " " & CStr(r(2))).ToArray()
    End Function

    <Fact>
    Public Sub StudentsAndClassesAreSentWithGroupTierAndClass()
        Dim o10, o11 As Integer
        Dim t10 = Turma("10A", 14, o10)
        Dim t11 = Turma("11B", 15, o11)
        ' Tier cases: "A" is expected as EscalaoID 2, "SASE 1" maps through _escaloes to 5, and ""
        ' falls back to the normal tier 1.
        Dim rui = Aluno(o10, "Rui", 101, "A")
        Aluno(o10, "Ana", 102, "SASE 1")
        Aluno(o11, "Eva", 103, "")

        Assert.Equal(1, _service.CreateUser(_ws.Url, t10, rui, 1, 2025, _escaloes, "admin", "10.0.0.1"))
        Dim lista As New List(Of DTOTurmaNew) From {New DTOTurmaNew With {.PK_Turma = t10, .Designacao = "10A"}, New DTOTurmaNew With {.PK_Turma = t11, .Designacao = "11B"}}
        ' Rui was already sent by CreateUser, yet the count is 3 and the user names are exactly
        ' Rui, Ana and Eva, so sending him again does not duplicate him.
        Assert.Equal(3, _service.CreateUsers(_ws.Url, lista, True, 1, 2025, _escaloes, "admin", "10.0.0.1"))

        Dim estado = _ws.Estado()
        Assert.Equal({"10", "11"}, estado.Elements("WSAno").Select(Function(a) CStr(a.Element("Nome"))))
        Dim turmas = estado.Elements("WSTurma").ToList()
        Assert.Equal({"10A", "11B"}, turmas.Select(Function(t) CStr(t.Element("Nome"))))
        Assert.Equal({"10", "11"}, turmas.Select(Function(t) CStr(t.Element("Ano").Element("Nome"))))
        Assert.All(turmas, Sub(t)
                               Assert.Equal("Cursos Profissionais", CStr(t.Element("Ciclo").Element("Nome")))
                               Assert.Equal("Profissional", CStr(t.Element("Regime").Element("Nome")))
                               Assert.Equal(1, CLng(t.Element("EstablecimentoID")))
                           End Sub)

        Dim u = Utilizadores(estado)
        Assert.Equal({"Rui", "Ana", "Eva"}, u.Keys)
        Assert.Equal(CStr(rui), CStr(u("Rui").Element("ExternalID")))
        Assert.Equal(101, CLng(u("Rui").Element("Processo")))
        Assert.Equal("Rua A Lisboa", CStr(u("Rui").Element("Morada")))
        ' A student stored with Sexo "M" is expected to be exported as True.
        Assert.True(CBool(u("Rui").Element("Sexo")))
        Assert.True(CBool(u("Rui").Element("SaidaLivre")))
        Assert.Equal(New Date(2008, 3, 4), CDate(u("Rui").Element("DataNascimento")))
        Assert.Equal("234567890", CStr(u("Rui").Element("NContribuinte")))
        Dim turmaID = Function(nome As String) CLng(turmas.First(Function(t) CStr(t.Element("Nome")) = nome).Element("ID"))
        ' Each tuple gives the name, the expected tier ID and the class name; every user is
        ' expected in group 2.
        For Each caso In {("Rui", 2L, "10A"), ("Ana", 5L, "10A"), ("Eva", 1L, "11B")}
            Assert.Equal({2L}, Ligacoes(estado, "GrupoUtilizador", "GrupoID", u(caso.Item1)))
            Assert.Equal({caso.Item2}, Ligacoes(estado, "EscalaoUtilizador", "EscalaoID", u(caso.Item1)))
            Assert.Equal({turmaID(caso.Item3)}, Ligacoes(estado, "TurmaUtilizador", "TurmaID", u(caso.Item1)))
        Next
        ' One log row comes from CreateUser and one per class from CreateUsers, each written with
        ' the class key and the year.
        Assert.Equal({t10 & " 2025 ACTUALIZAR ALUNO", t10 & " 2025 ACTUALIZAR ALUNOS E TURMAS", t11 & " 2025 ACTUALIZAR ALUNOS E TURMAS"}, Logs())
    End Sub

    <Fact>
    Public Sub EveryUserLeavesItsClassAndTheRunIsLogged()
        Dim oferta As Integer
        Dim t = Turma("10A", 14, oferta)
        _service.CreateUser(_ws.Url, t, Aluno(oferta, "Rui", 101, "A"), 1, 2025, _escaloes, "admin", "10.0.0.1")
        Assert.Single(_ws.Estado().Elements("TurmaUtilizador"))

        ' Called with year 2024, which is logged with class key 0. The run removes every class
        ' link but leaves the user itself.
        Assert.True(_service.ColocaAlunosSemTurma(_ws.Url, 2024, "admin", "10.0.0.1"))
        Dim estado = _ws.Estado()
        Assert.Empty(estado.Elements("TurmaUtilizador"))
        Assert.Single(estado.Elements("WSUtilizador"))
        Assert.Equal("0 2024 ANULAR TURMAS", Logs().Last())
    End Sub

    <Fact>
    Public Sub ProbeIsTrueAgainstTheServiceAndFalseWhenNothingAnswers()
        Assert.True(_service.VerificaLigacaoWebServiceSigeOK(_ws.Url))
        ' A url where nothing listens makes the probe return False rather than throw.
        Assert.False(_service.VerificaLigacaoWebServiceSigeOK(Sige3ServerFixture.UrlLivre()))
    End Sub

    <Fact>
    Public Sub TierLetterInAnyCaseUnknownTierIsNormalAndNoTierWhenNotExported()
        Dim oferta As Integer
        Dim t = Turma("12C", 16, oferta)
        ' Lowercase "b" is expected as tier 3, the same way "A" gives 2; the letter "Z" has no
        ' match and falls back to the normal tier, 1.
        Aluno(oferta, "Rui", 101, "b")
        Aluno(oferta, "Ana", 102, "Z")
        Dim lista As New List(Of DTOTurmaNew) From {New DTOTurmaNew With {.PK_Turma = t, .Designacao = "12C"}}

        Assert.Equal(2, _service.CreateUsers(_ws.Url, lista, True, 1, 2025, _escaloes, "admin", "10.0.0.1"))
        Dim estado = _ws.Estado()
        Dim u = Utilizadores(estado)
        Assert.Equal({3L}, Ligacoes(estado, "EscalaoUtilizador", "EscalaoID", u("Rui")))
        Assert.Equal({1L}, Ligacoes(estado, "EscalaoUtilizador", "EscalaoID", u("Ana")))

        _ws.Reinicia()
        ' With the third argument False, users and class links are still sent, but no tier links
        ' are.
        _service.CreateUsers(_ws.Url, lista, False, 1, 2025, _escaloes, "admin", "10.0.0.1")
        estado = _ws.Estado()
        Assert.Equal(2, estado.Elements("WSUtilizador").Count())
        Assert.Empty(estado.Elements("EscalaoUtilizador"))
        Assert.Equal(2, estado.Elements("TurmaUtilizador").Count())
    End Sub

    <Fact>
    Public Sub StudentOutsideTheClassOrClassWithoutStudentsSendsNoUser()
        Dim o10, o11 As Integer
        Dim t10 = Turma("10A", 14, o10)
        Dim t11 = Turma("11B", 15, o11)
        Dim eva = Aluno(o11, "Eva", 103, "")

        ' Eva is not enrolled in t10's shift, so nothing is sent for her. A class with no students
        ' sends neither users nor the class, yet the CreateUsers run is still logged, while
        ' CreateUser writes no row.
        Assert.Equal(0, _service.CreateUser(_ws.Url, t10, eva, 1, 2025, _escaloes, "admin", "10.0.0.1"))
        Assert.Equal(0, _service.CreateUsers(_ws.Url, New List(Of DTOTurmaNew) From {New DTOTurmaNew With {.PK_Turma = t10, .Designacao = "10A"}}, True, 1, 2025, _escaloes, "admin", "10.0.0.1"))
        Dim estado = _ws.Estado()
        Assert.Empty(estado.Elements("WSUtilizador"))
        Assert.Empty(estado.Elements("WSTurma"))
        Assert.Equal({t10 & " 2025 ACTUALIZAR ALUNOS E TURMAS"}, Logs())
    End Sub

    <Fact>
    Public Sub WithoutTheServiceTheRunFailsAndLogsNothing()
        ' The failure propagates as an exception and no log row is written, because the log is
        ' checked right after.
        Assert.ThrowsAny(Of Exception)(Function() _service.ColocaAlunosSemTurma(Sige3ServerFixture.UrlLivre(), 2024, "admin", "10.0.0.1"))
        Assert.Empty(Logs())
    End Sub
End Class
