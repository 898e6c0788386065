''' <summary>
''' Exercises RegistoDisciplinarService from end to end: a student's disciplinary records, and the
''' per-school lists of reasons and penalties that those records point at. Saving with key 0 inserts
''' and saving with an existing key updates. A reason or penalty can be deleted only while no record
''' refers to it.
''' </summary>
Public Class RegistoDisciplinarTests
    Inherits DbTest

    Private ReadOnly _service As New RegistoDisciplinarService()

    <Fact>
    Public Sub RecordsOfAStudentAreSavedListedReadAndDeleted()
        Dim motivo = Insert("Recorrente", "C_MotivoDisciplinar", "FK_Escola", 1, "Codigo", "M1", "Descricao", "Falta de respeito")
        Dim pena = Insert("Recorrente", "C_PenaDisciplinar", "FK_Escola", 1, "Codigo", "P1", "Descricao", "Repreensão")

        ' Key 0 inserts, and the penalty date is passed as text. The second record has no penalty
        ' (0) and an empty date.
        _service.GravaRegistoDisciplinar(0, 1, 7, 3, 9, New Date(2026, 3, 2), motivo, "PD-12", pena, "05/03/2026", "Primeira")
        _service.GravaRegistoDisciplinar(0, 1, 7, 3, 9, New Date(2026, 1, 20), motivo, "PD-10", 0, "", "Anterior")

        Dim lista = _service.DaListaRegistoDisciplinarAluno(7)
        ' Records are listed by occurrence date, so January's comes before March's even though it
        ' was saved later.
        Assert.Equal({"Anterior", "Primeira"}, lista.Select(Function(r) r.Observacoes))
        Dim registo = lista(1)
        ' DescricaoMotivo and DescricaoPena carry the codes, not the descriptions; a record with
        ' no penalty reads as empty strings.
        Assert.Equal("M1", registo.DescricaoMotivo)
        Assert.Equal("P1", registo.DescricaoPena)
        Assert.Equal("05/03/2026", registo.DataPena)
        Assert.Equal(New Date(2026, 3, 2), registo.DataOcorrencia)
        Assert.Equal("", lista(0).DescricaoPena)
        Assert.Equal("", lista(0).DataPena)

        Dim lido = _service.DaLinhaRegistoDisciplinarAluno(registo.PK_RegistoDisciplinar, 7, 3, 9, 1)
        Assert.Equal("PD-12", lido.NumProcessoDisciplinar)
        Assert.Equal(pena, lido.FK_PenaDisciplinar)

        ' A blank penalty date reads back as "".
        _service.GravaRegistoDisciplinar(registo.PK_RegistoDisciplinar, 1, 7, 3, 9, New Date(2026, 3, 2), motivo, "PD-12", pena, " ", "Revista")
        lido = _service.DaLinhaRegistoDisciplinarAluno(registo.PK_RegistoDisciplinar, 7, 3, 9, 1)
        Assert.Equal("Revista", lido.Observacoes)
        Assert.Equal("", lido.DataPena)

        _service.ApagaRegistoDisciplinar(registo.PK_RegistoDisciplinar)
        Assert.Single(_service.DaListaRegistoDisciplinarAluno(7))
    End Sub

    <Fact>
    Public Sub UnknownRecordReadsAsTheGivenDefaults()
        ' An unknown key gives a record with that key, today's date and no reason, instead of
        ' Nothing.
        Dim lido = _service.DaLinhaRegistoDisciplinarAluno(99, 7, 3, 9, 1)
        Assert.Equal(99, lido.PK_RegistoDisciplinar)
        Assert.Equal(Date.Now.Date, lido.DataOcorrencia)
        Assert.Equal(0, lido.FK_MotivoDisciplinar)
    End Sub

    <Fact>
    Public Sub ReasonsAndPenaltiesOfASchoolAreSavedListedAndDeletedWhenUnused()
        ' The lists are per school and ordered by code, so M1 comes first though saved second, and
        ' school 5's reason is left out.
        _service.GravaMotivoDisciplinar(New List(Of DTOMotivoDisciplinar) From {New DTOMotivoDisciplinar(0, "M2", "Atraso"), New DTOMotivoDisciplinar(0, "M1", "Agressão")}, 4)
        _service.GravaPenaDisciplinar(New List(Of DTOPenaDisciplinar) From {New DTOPenaDisciplinar(0, "P1", "Suspensão")}, 4)
        Insert("Recorrente", "C_MotivoDisciplinar", "FK_Escola", 5, "Codigo", "X", "Descricao", "Outra escola")

        Dim motivos = _service.DaListaMotivosDisciplinares(4)
        Assert.Equal({"M1", "M2"}, motivos.Select(Function(m) m.Codigo))
        Assert.Equal("Agressão", motivos(0).Designacao)
        Dim pena = Assert.Single(_service.DaListaPenasDisciplinares(4))

        motivos(0).Designacao = "Agressão física"
        _service.GravaMotivoDisciplinar(New List(Of DTOMotivoDisciplinar) From {motivos(0)}, 4)
        Assert.Equal("Agressão física", _service.DaListaMotivosDisciplinares(4)(0).Designacao)

        ' Once a record refers to them, neither this reason nor this penalty may be deleted; the
        ' unused reason still may.
        Insert("Recorrente", "M_RegistoDisciplinar", "FK_Aluno", 1, "FK_MotivoDisciplinar", motivos(0).PK_MotivoDisciplinar, "FK_PenaDisciplinar", pena.PK_PenaDisciplinar)
        Assert.False(_service.VerificaPodeApagarMotivoDisciplinar(motivos(0).PK_MotivoDisciplinar))
        Assert.False(_service.VerificaPodeApagarPenaDisciplinar(pena.PK_PenaDisciplinar))
        Assert.True(_service.VerificaPodeApagarMotivoDisciplinar(motivos(1).PK_MotivoDisciplinar))

        _service.ApagaMotivoDisciplinar(motivos(1).PK_MotivoDisciplinar)
        _service.ApagaPenaDisciplinar(pena.PK_PenaDisciplinar)
        Assert.Single(_service.DaListaMotivosDisciplinares(4))
        Assert.Empty(_service.DaListaPenasDisciplinares(4))
    End Sub
End Class
