Imports System.Drawing
Imports System.IO

''' <summary>
''' xUnit creates a new instance of the test class for every test, so these two services are never
''' shared between tests.
''' </summary>
Public Class NotificacoesImagensTests
    Inherits DbTest

    Private ReadOnly _notificacoes As New NotificacoesService()
    Private ReadOnly _imagens As New ImagensService()

    ''' <summary>
    ''' Encodes a blank bitmap of the given width and height 3 as PNG bytes. The logo tests give
    ''' each logo a different width, so once the service decodes them, Width alone shows which
    ''' column each image came from.
    ''' </summary>
    Private Shared Function Png(largura As Integer) As Byte()
        Using b As New Bitmap(largura, 3), s As New MemoryStream()
            b.Save(s, Imaging.ImageFormat.Png)
            Return s.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Takes ownership of the reader and disposes it. Returns the Content column of the first row
    ''' as bytes, or Nothing when the reader has no row; a missing photo is asserted that way.
    ''' </summary>
    Private Shared Function Conteudo(reader As IDataReader) As Byte()
        Using reader
            Return If(reader.Read(), CType(reader("Content"), Byte()), Nothing)
        End Using
    End Function

    <Fact>
    Public Sub MessagesAreSentListedPerSenderAndDayAndDeletedWithALog()
        ' Each dictionary key names a recipient as FK_ProfessorAlunos#FK_ProfessorProfissional,
        ' and its value is the recipient's tax number, which later appears in the deletion log as
        ' NIFProfessorDestinatario. The sender has keys 4 and 10. ids(0) is the message to "0#20",
        ' as the attachment and the log show.
        Dim ids = _notificacoes.GravaNotificacoes(New Dictionary(Of String, String) From {{"0#20", "222"}, {"7#30", "333"}}, "Reunião", "Às 15h", 4, 10, "111")
        ' The attachment makes TemAnexos true for this message only.
        _imagens.GravaDocumentosNotificacoes(ids(0), "ordem.pdf", {1, 2})
        ' Written straight into the table: a second message to 20, from 11 and dated yesterday, so
        ' that 20's received list has two sender groups.
        Insert("Ident", "D_NotificacaoProfessor", "FK_ProfessorAlunos", 0, "FK_ProfessorProfissional", 11, "FK_ProfessorDestinatarioAlunos", 0, "FK_ProfessorDestinatarioProfissional", 20, "Data", Date.Today.AddDays(-1), "Assunto", "Ontem", "Apagado", 0, "ApagadoDestinatario", 0)

        ' Sender 10 sees one sent group per recipient, keyed by the recipient's professional key,
        ' all typed "E".
        Dim enviadas = _notificacoes.DaListaNotificacoesDoProfessor(10)
        Assert.Equal({20, 30}, enviadas.Select(Function(g) g.FK_ProfessorProfissional).OrderBy(Function(i) i))
        Assert.All(enviadas, Sub(g) Assert.Equal("E", g.Tipo))
        ' Recipient 20 sees one group per sender, typed "R", with 10 before 11. The first group
        ' holds exactly the message saved above, dated today.
        Dim recebidas = _notificacoes.DaListaNotificacoesDoProfessor(20)
        Assert.Equal({10, 11}, recebidas.Select(Function(g) g.FK_ProfessorProfissional))
        Dim n = Assert.Single(recebidas(0).ListaNotificacoes)
        Assert.Equal({ids(0), 4, 10}, {n.PK_NotificacaoProfessor, n.FK_ProfessorAlunos, n.FK_ProfessorProfissional})
        Assert.Equal({"R", "Reunião", "Às 15h"}, {n.Tipo, n.Assunto, n.Notificacao})
        Assert.True(n.TemAnexos)
        Assert.Equal(Date.Today, n.Data)

        ' The recipient deletes the message. It leaves 20's list, but sender 10 still sees both
        ' sent groups. One log row records the message key, subject, recipient tax number, IP and
        ' user.
        _notificacoes.ApagaNotificacao(ids(0), 20, "10.0.0.5", "prof20")
        Assert.Equal({11}, _notificacoes.DaListaNotificacoesDoProfessor(20).Select(Function(g) g.FK_ProfessorProfissional))
        Assert.Equal(2, _notificacoes.DaListaNotificacoesDoProfessor(10).Count)
        Dim log = Rows("Ident", "SELECT * FROM D_NotificacaoApagadaProfessorLog").Rows(0)
        Assert.Equal({CObj(ids(0)), "Reunião", "222", "10.0.0.5", "prof20"}, {log("FK_NotificacaoProfessor"), log("Assunto"), log("NIFProfessorDestinatario"), log("Ip"), log("Utilizador")})
    End Sub

    <Fact>
    Public Sub SenderDeletesOnlyOnItsSideAndTeachersOfTheStudentsDatabaseGroupByTheirKey()
        ' This message goes from 10 to teacher 5 of the students database, whose professional key
        ' is 0. The next two come from students-database teachers 5 and 6 to 10.
        Dim ids = _notificacoes.GravaNotificacoes(New Dictionary(Of String, String) From {{"5#0", "555"}}, "A", "B", 4, 10, "111")
        _notificacoes.GravaNotificacoes(New Dictionary(Of String, String) From {{"0#10", "111"}}, "C", "D", 5, 0, "555")
        _notificacoes.GravaNotificacoes(New Dictionary(Of String, String) From {{"0#10", "111"}}, "E", "F", 6, 0, "666")

        ' Both received senders have professional key 0, yet they must form two groups, one per
        ' FK_ProfessorAlunos key, each holding a single message.
        Dim recebidas = _notificacoes.DaListaNotificacoesDoProfessor(10).Where(Function(g) g.Tipo = "R").ToList()
        Assert.Equal({"C", "E"}, recebidas.Select(Function(g) Assert.Single(g.ListaNotificacoes).Assunto).OrderBy(Function(s) s))
        ' The sent group carries the recipient's keys 5 and 0. Nothing is attached, so TemAnexos
        ' is false.
        Dim enviada = Assert.Single(_notificacoes.DaListaNotificacoesDoProfessor(10), Function(g) g.Tipo = "E")
        Assert.Equal({5, 0}, {enviada.FK_ProfessorAlunos, enviada.FK_ProfessorProfissional})
        Assert.False(Assert.Single(enviada.ListaNotificacoes).TemAnexos)

        ' Deleting as 10, the sender this time, sets only Apagado, with an empty IP.
        ' ApagadoDestinatario stays false, so the recipient keeps the message.
        _notificacoes.ApagaNotificacao(ids(0), 10, "", "prof10")
        Assert.DoesNotContain(_notificacoes.DaListaNotificacoesDoProfessor(10), Function(g) g.Tipo = "E")
        Dim r = Rows("Ident", "SELECT Apagado, ApagadoDestinatario FROM D_NotificacaoProfessor WHERE PK_NotificacaoProfessor = " & ids(0)).Rows(0)
        Assert.Equal({True, False}, {CBool(r(0)), CBool(r(1))})
    End Sub

    <Fact>
    Public Sub AttachmentsOfAMessageAreSavedAndListed()
        ' Attachments go to messages 8 and 9. Listing 8 must return exactly its two files with the
        ' bytes unchanged; the test does not fix their order, hence the sort.
        _imagens.GravaDocumentosNotificacoes(8, "a.pdf", {1, 2, 3})
        _imagens.GravaDocumentosNotificacoes(8, "b.doc", {4})
        _imagens.GravaDocumentosNotificacoes(9, "c.txt", {5})

        Dim anexos = _imagens.DaListaDocumentosNotificacoes(8)
        Assert.Equal({"a.pdf", "b.doc"}, anexos.Select(Function(a) a.NomeAnexo).OrderBy(Function(s) s))
        Assert.Equal(New Byte() {1, 2, 3}, anexos.First(Function(a) a.NomeAnexo = "a.pdf").FicheiroAnexo)
    End Sub

    <Fact>
    Public Sub RecipientsAreTheNamedTeachersOncePerTaxNumber()
        ' Two rows share tax number 111, one has a blank name and one has no tax number. Only the
        ' first 111 row and Rui are expected, in that order. So a duplicate tax number keeps the
        ' first row's key and name, and blank names or missing tax numbers are dropped.
        Dim ana = Insert("Ident", "D_Professor", "Nome", "Ana", "NumeroContribuinte", "111")
        Insert("Ident", "D_Professor", "Nome", "Ana (2)", "NumeroContribuinte", "111")
        Dim rui = Insert("Ident", "D_Professor", "Nome", "Rui", "NumeroContribuinte", "222")
        Insert("Ident", "D_Professor", "Nome", " ", "NumeroContribuinte", "333")
        Insert("Ident", "D_Professor", "Nome", "Sem NIF")

        ' This is true while D_Professor exists; the next test renames the table to get false.
        Assert.True(_notificacoes.VerificaSeUsaInovarAlunos())
        Dim lista = _notificacoes.DaListaProfessoresAlunosEProfissional()
        Assert.Equal({ana, rui}, lista.Select(Function(p) p.PK_Professor))
        Assert.Equal({"Ana", "Rui"}, lista.Select(Function(p) p.Nome))
        Assert.Equal({"111", "222"}, lista.Select(Function(p) p.NumeroContribuinte))
    End Sub

    <Fact>
    Public Sub WithoutTheTeachersTableTheStudentsDatabaseIsNotInUse()
        ' Renaming the table makes it vanish for the check. Finally renames it back even when the
        ' assert fails, so later tests still find it.
        DbBridge.Execute(Connection("Ident"), "RENAME TABLE D_Professor TO D_Professor_fora")
        Try
            Assert.False(_notificacoes.VerificaSeUsaInovarAlunos())
        Finally
            DbBridge.Execute(Connection("Ident"), "RENAME TABLE D_Professor_fora TO D_Professor")
        End Try
    End Sub

    <Fact>
    Public Sub StudentPhotoReadsBackByteForByteAndIsReplacedUnderItsKey()
        ' 70,000 bytes cycling through 0 to 255. That is more than 65,535, so a cut at that size
        ' or any reordered byte fails the comparison.
        Dim foto = Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 256)).ToArray()
        ' Key 0 saves a new photo for student 42 and returns its key.
        Dim id = _imagens.GravaFotoAluno(0, 42, foto)
        Assert.Equal(foto, Conteudo(_imagens.DaFotoAluno(42)))

        ' Saving with that key replaces the content and returns the same key, and the table still
        ' holds one row. A student with no photo reads as Nothing.
        Assert.Equal(id, _imagens.GravaFotoAluno(id, 42, {9, 8}))
        Assert.Equal(New Byte() {9, 8}, Conteudo(_imagens.DaFotoAluno(42)))
        Assert.Equal(1L, Scalar("Imagens", "SELECT COUNT(*) FROM I_Imagem"))
        Assert.Null(Conteudo(_imagens.DaFotoAluno(43)))
    End Sub

    <Fact>
    Public Sub DocumentsOfALessonSummaryAreSavedListedReadRenamedAndDeleted()
        ' b.pdf is saved before a.pdf, yet summary 7's list must give a first, so the order is not
        ' insertion order. Summary 8's document stays out.
        Dim b = _imagens.GravaDocumentoSumario(0, 7, "b.pdf", "Ficha", {1, 2})
        Dim a = _imagens.GravaDocumentoSumario(0, 7, "a.pdf", "Guião", {3})
        _imagens.GravaDocumentoSumario(0, 8, "c.pdf", "Outro", {4})

        Dim lista = _imagens.DaListaDocumentosSumario(7)
        Assert.Equal({a, b}, lista.Select(Function(d) d.PK_DocumentoSumarioProfissional))
        Assert.Equal({"Guião", "Ficha"}, lista.Select(Function(d) d.Descricao))

        ' Only the description changes; file name, summary key and bytes read back as saved.
        _imagens.GravaDescricaoSumario(b, "Ficha 2")
        Dim lido = _imagens.DaDadosDocumentoSumario(b)
        Assert.Equal({"b.pdf", "Ficha 2"}, {lido.NomeFicheiro, lido.Descricao})
        Assert.Equal(7, lido.FK_Sumario)
        Assert.Equal(New Byte() {1, 2}, lido.Documento)

        ' After deletion, the read gives Nothing and summary 7 keeps one document.
        _imagens.ApagaDocumentoSumario(b)
        Assert.Null(_imagens.DaDadosDocumentoSumario(b))
        Assert.Single(_imagens.DaListaDocumentosSumario(7))
    End Sub

    <Fact>
    Public Sub ReportLogosAsImagesBytesAndReaders()
        ' Widths 5 to 8 tell the four logos apart once they are decoded.
        Dim escola = Png(5), me_ = Png(6), mt = Png(7), fse = Png(8)
        Insert("Imagens", "C_LogotiposRelatoriosRecorrente", "FK_Escola", 3, "LogotipoEscola", escola, "LogotipoMinisterio", me_, "LogotipoMinisterioTrabalho", mt, "LogotipoFundoSocialEuropeu", fse, "LogotipoEscolaDireita", False)

        ' The same row is read three ways: as decoded images, as unchanged raw bytes, and through
        ' one reader per logo column.
        Dim imagens = _imagens.DaLogotiposRelatorios(3)
        Assert.Equal({5, 6, 7, 8}, {imagens.Logotipo_Escola, imagens.Logotipo_ME, imagens.Logotipo_MT, imagens.Logotipo_FSE}.Select(Function(i) i.Width))
        Assert.False(imagens.LogotipoEscola_Direita)
        Dim bytes = _imagens.DaLogotiposRelatoriosByte(3)
        Assert.Equal({escola, me_, mt, fse}, {bytes.Logotipo_Escola, bytes.Logotipo_ME, bytes.Logotipo_MT, bytes.Logotipo_FSE})
        Assert.False(bytes.LogotipoEscola_Direita)
        Assert.Equal(escola, Conteudo(_imagens.DaFotoLogotipoEscola(3)))
        Assert.Equal(me_, Conteudo(_imagens.DaFotoLogotipoMinisterioEducacao(3)))
        Assert.Equal(mt, Conteudo(_imagens.DaFotoLogotipoMinisterioTrabalho(3)))
        Assert.Equal(fse, Conteudo(_imagens.DaFotoLogotipoFundoSocialEuropeu(3)))
    End Sub

    <Fact>
    Public Sub MissingLogosAreNothingAndTheSchoolLogoGoesRightByDefault()
        ' Only the school logo is set; LogotipoEscolaDireita is left unset.
        Insert("Imagens", "C_LogotiposRelatoriosRecorrente", "FK_Escola", 3, "LogotipoEscola", Png(5))

        ' Absent logos come back as Nothing, and the alignment flag defaults to true.
        Dim imagens = _imagens.DaLogotiposRelatorios(3)
        Assert.Equal(5, imagens.Logotipo_Escola.Width)
        Assert.Null(imagens.Logotipo_ME)
        Assert.True(imagens.LogotipoEscola_Direita)
        ' School 4 has no row at all, so every logo is Nothing and the flag is still true.
        Dim nenhum = _imagens.DaLogotiposRelatoriosByte(4)
        Assert.Null(nenhum.Logotipo_Escola)
        Assert.True(nenhum.LogotipoEscola_Direita)
        Assert.Null(_imagens.DaLogotiposRelatorios(4).Logotipo_FSE)
    End Sub
End Class
