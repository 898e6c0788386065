Public Class CursoRecorrenteTests
    Inherits DbTest

    Private ReadOnly _habs As New HabilitacoesServiceNew()
    Private _oficial, _port, _mat As Integer
    Private _hab As DTOHabilitacaoDoAluno

    ' Student 5's record of the official course (code 7): Português (3 modules), Matemática (group 3, 6), Inglês (9).
    ' Returns the enrolment in 11A, which takes Matemática from the old course with that code (line 71, shift 2).
    Private Function NovaMatricula() As DTOMatriculaNew
        Catalogo.Modulos()
        _oficial = Catalogo.Curso("Informática", 7, True)
        _port = Catalogo.Disciplina(_oficial, "Português", 0, 1, 14)
        _mat = Catalogo.Disciplina(_oficial, "Matemática", 3, 2, 14, 15)
        Catalogo.Disciplina(_oficial, "Inglês", 0, 3, 14, 15, 16)
        Dim antiga = Catalogo.Matriz(Catalogo.Curso("Informática (plano antigo)", 7, False), _mat, 3, 1, 14, 15)
        Dim turma = Insert("Recorrente", "M_Turma", "Designacao", "11A", "AnoLectivo", 2025, "FK_Ano", 15)
        Dim turno = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", turma, "FK_MatrizCurricular", antiga), "Numero", 2)
        _habs.CriaCurriculoNasHabilitacoes(_oficial, 5)
        _hab = _habs.DaListaHabilitacoesDoAluno(5)(0)
        Dim m As New DTOMatriculaNew With {.PK_Matricula = 40, .FK_Aluno = 5, .FK_Turma = turma}
        m.ListaDisciplinasMatricula.Add(New DTODisciplinasMatriculaNew(_mat, 3, 71, turno, 3, #1/1/1900#, 0, "", 0, 2))
        Return m
    End Function

    <Fact>
    Public Sub EnrolmentMenuPlacesTheRecordsModulesInTheYearSlots()
        Dim matricula = NovaMatricula()
        Insert("Recorrente", "C_SituacaoMatricula", "PK_SituacaoMatricula", 3, "Abreviatura", "TR")
        Dim port = _hab.ListaDisciplinasHabilitacao(0).ListaModulos
        port(0).Nota = 12 : port(1).FK_Situacao = 3
        _hab.ListaDisciplinasHabilitacao(1).ListaModulos(3).Nota = 15
        _habs.GuardaModulos(port.Concat(_hab.ListaDisciplinasHabilitacao(1).ListaModulos).ToList(), "secretaria")
        Dim srv As New CursoRecorrenteService(_oficial)

        Assert.True(srv.VerificaDisciplinaOferecidaNoAno(_mat, 3, 2, 15))
        Assert.False(srv.VerificaDisciplinaOferecidaNoAno(_mat, 3, 2, 16))
        Assert.True(srv.VerificaDisciplinaOferecidaNoAno(_port, 0, 2, 14))

        Dim menu = srv.DaRegistosDaMatriculaHabilitacao(matricula)
        Assert.Equal({"Português", "Matemática", "Inglês"}, menu.Select(Function(x) x.NomeDisciplina))
        ' Three modules go to the year-12 slots, six to the year-10 and year-11 slots, nine to all.
        Assert.Equal({"12", "TR", ""}, {menu(0).Modulo12_1.Texto, menu(0).Modulo12_2.Texto, menu(0).Modulo12_3.Texto})
        Assert.Equal({0, 1}, {menu(0).Modulo10_1.Pk_HabModulo, menu(0).Modulo12_1.Fk_Modulo})
        Assert.Equal({"False", "True", "71", "2"}, {CStr(menu(0).TemNota), CStr(menu(1).TemNota), CStr(menu(1).FK_LinhaMatricula), CStr(menu(1).NumOfertaTurno)})
        Assert.Equal({4, 15, 0}, {menu(1).Modulo11_1.Fk_Modulo, menu(1).Modulo11_1.Nota, menu(1).Modulo12_1.Pk_HabModulo})
        Assert.Equal({1, 9}, {menu(2).Modulo10_1.Fk_Modulo, menu(2).Modulo12_3.Fk_Modulo})

        ' A class of a course with no official course of its code gives an empty menu.
        Dim turmaSemOficial = Insert("Recorrente", "M_Turma", "Designacao", "10E", "AnoLectivo", 2025, "FK_Ano", 14)
        Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", turmaSemOficial, "FK_MatrizCurricular", Catalogo.Matriz(Catalogo.Curso("Electrónica", 9, False), _port, 0, 1, 14))
        Assert.Empty(srv.DaRegistosDaMatriculaHabilitacao(New DTOMatriculaNew With {.PK_Matricula = 41, .FK_Aluno = 5, .FK_Turma = turmaSemOficial}))

        ' The second form adds subjects of the student's other records that the official one lacks, and shows a
        ' module's situation only for subjects of the enrolment whose line is in situation 2, 3 or 4.
        Dim outro = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 5, "FK_Curso", Catalogo.Curso("Multimédia", 8, True))
        Catalogo.DisciplinaHab(outro, _port, 0, "Português", 18, 18, 18)
        Catalogo.DisciplinaHab(outro, Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Física"), 0, "Física", 0, 0, 0)
        Dim menu2 = srv.DaRegistosDaMatriculaHabilitacao2(matricula)
        Assert.Equal({"Português", "Matemática", "Inglês", "Física"}, menu2.Select(Function(x) x.NomeDisciplina))
        Assert.Equal({"12", "", ""}, {menu2(0).Modulo12_1.Texto, menu2(0).Modulo12_2.Texto, menu2(0).Modulo12_3.Texto})
        Assert.Equal({"TR", "15"}, {menu2(1).Modulo10_1.Texto, menu2(1).Modulo11_1.Texto})
    End Sub

    <Fact>
    Public Sub SituationsChosenInTheMenuAreSavedForTheClassYear()
        Dim matricula = NovaMatricula()
        Dim srv As New CursoRecorrenteService(_oficial)
        Dim menu = srv.DaRegistosDaMatriculaHabilitacao(matricula)
        Dim mat = menu(1)
        mat.Modulo10_1.Fk_Situacao = 3 : mat.Modulo11_1.Fk_Situacao = 2 : mat.Modulo11_3.Fk_Situacao = 4
        srv.GuardaSituacaoHabilitacoes(mat, 15)
        ' Português has no year-10 modules: its empty slots save nothing.
        srv.GuardaSituacaoHabilitacoes(menu(0), 14)

        Dim lido = _habs.DaHabilitacaoDoAluno(_hab.PK_HabilitacoesRecorrente).ListaDisciplinasHabilitacao(1)
        Assert.Equal({0, 0, 0, 2, 0, 4}, lido.ListaModulos.Select(Function(m) m.FK_Situacao))
        Assert.Equal(18L, Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos"))
    End Sub
End Class
