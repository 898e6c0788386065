''' <summary>
''' Tests the per-student report queries of ImpressoesServicesNew against a database that each test
''' seeds row by row through the inherited Insert helper, which returns the new row's key. The
''' private builders depend on each other: Turma sets the shared _curso and _turma fields, so Oferta
''' must come after it, and each Oferta adds a curriculum row, a curricular offer in the current
''' class and one shift. Linha ties an enrolment to that shift key, and Habilitacao adds a
''' qualification subject with one module per grade given. Linhas flattens a result table into
''' pipe-joined strings of chosen columns, so one Assert.Equal checks whole rows. Some tests call
''' Turma twice or point _turma at a new class to build a second class.
''' </summary>
Public Class ImpressoesAlunoTests
    Inherits DbTest

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so this service and the two key
    ''' fields below start fresh every time.
    ''' </summary>
    Private ReadOnly _service As New ImpressoesServicesNew()
    ''' <summary>
    ''' Keys of the class and course that Turma created last; Oferta reads both, so offers made
    ''' before any Turma call get key 0 for both.
    ''' </summary>
    Private _turma, _curso As Integer

    ' Class "A" of the school year 2025, year Fk_Ano 14, under a course (official or not).
    Private Sub Turma(Optional oficial As Boolean = False)
        ' The course is inserted before the class so that _curso is set before any Oferta. A
        ' second call replaces both keys, and later offers go to the new class and course, which
        ' is how the non-official course test adds an official one.
        _curso = Insert("Recorrente", "C_Curso", "Nome", "Curso", "CursoOficial", oficial)
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "A", "AnoLectivo", 2025, "FK_Ano", 14)
    End Sub

    ' A subject offered in the class (by default in option group 0); returns its shift offer.
    Private Function Oferta(disciplina As Integer, ordem As Integer, Optional grupo As Object = 0) As Integer
        ' grupo is typed Object so a test can pass DBNull.Value and store a curriculum row with no
        ' option group.
        Dim matriz = Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", _curso, "FK_Disciplina", disciplina, "FK_GrupoOpcaoDisciplinar", grupo)
        Dim oc = Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", matriz, "CargaHoraria", 3, "Ordem", ordem)
        ' Every offer gets a single shift numbered 1, and callers link enrolments to this shift
        ' key.
        Return Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", oc, "Numero", 1)
    End Function

    Private Shared Function Disciplina(nome As String, Optional sigla As String = "") As Integer
        Return Insert("Recorrente", "C_Disciplina", "NomeExtenso", nome, "Sigla", sigla)
    End Function

    Private Shared Function Aluno(nome As String, processo As Integer) As Integer
        Return Insert("Ident", "I_IdentAluno", "Nome", nome, "NumeroProcesso", processo)
    End Function

    Private Shared Function Matricula(aluno As Integer) As Integer
        Return Insert("Recorrente", "M_Matricula", "FK_Aluno", aluno)
    End Function

    ''' <summary>
    ''' The default status 6 is the one Situacoes calls "Matriculado"; the declaration and exam
    ''' tests pass 7 or 2 to check filtering.
    ''' </summary>
    Private Shared Function Linha(matricula As Integer, ofertaTurno As Integer, Optional situacao As Integer = 6) As Integer
        Return Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", matricula, "FK_OfertaTurno", ofertaTurno, "FK_SituacaoMatricula", situacao)
    End Function

    ' A qualification subject of the record with its modules 1..n graded notas(i - 1); returns the subject's key.
    Private Shared Function Habilitacao(hab As Integer, disciplina As Integer, final As Double, notas As Double(), Optional situacaoModulo2 As Integer = 0) As Integer
        ' Always option group 0, and the final grade is stored on the subject row, not computed
        ' from the modules.
        Dim disc = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", disciplina,
                          "FK_GrupoOpcaoDisciplina", 0, "ClassificacaoFinal", final)
        ' Modules are numbered from 1, so an empty array adds no module rows, which is how the
        ' terms test builds a subject with nothing to list.
        For m = 1 To notas.Length
            ' A grade of 0 gets the 1/1/1900 date and any other grade 15/01/2026. Only module 2
            ' gets situacaoModulo2, and every other module gets situation 0. For example, {12, 0}
            ' gives module 1 graded 12 on 15/01/2026 and an ungraded module 2 with the 1900 date.
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", disc, "FK_Modulo", m, "Nota", notas(m - 1),
                   "DataNota", If(notas(m - 1) = 0, #1/1/1900#, #1/15/2026#), "FK_Situacao", If(m = 2, situacaoModulo2, 0))
        Next
        Return disc
    End Function

    Private Shared Function Linhas(dt As DataTable, ParamArray colunas As String()) As String()
        ' Rows stay in the order the table returns them, so a test that does not sort afterwards
        ' is also checking the report's row order.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", colunas.Select(Function(c) CStr(r(c))))).ToArray()
    End Function

    <Fact>
    Public Sub PhotoTableHoldsTheStudentsImageOrNoRow()
        ' Student 7 has no student row, so the photo lookup depends only on the image's FK_Aluno.
        Insert("Imagens", "I_Imagem", "FK_Aluno", 7, "Imagem", New Byte() {1, 2, 3})
        Dim foto = Assert.Single(_service.ImprimirFotoAluno(7).Rows.Cast(Of DataRow))
        Assert.Equal(New Byte() {1, 2, 3}, CType(foto("Foto"), Byte()))
        ' A student without an image gives an empty table, not Nothing.
        Assert.Empty(_service.ImprimirFotoAluno(8).Rows)
    End Sub

    ' Each subject row shows that subject's own module grades (not another subject's of the same option group; no
    ' group in the curriculum reads as group 0) and the unjustified (type 1) and justified (type 4) absence periods
    ' within the dates.
    <Fact>
    Public Sub InformationSheetShowsEachSubjectsGradesAndAbsences()
        Turma()
        Dim pt = Disciplina("Português")
        Dim ing = Disciplina("Inglês")
        Dim rui = Aluno("Rui", 123)
        Dim mat = Matricula(rui)
        Dim linhaPt = Linha(mat, Oferta(pt, 1))
        ' This line has order 2, but the expected output is compared after sorting, so subject
        ' order is not what is being checked.
        Linha(mat, Oferta(ing, 2, DBNull.Value))
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", rui)
        Habilitacao(hab, pt, 13, {12, 14.5})
        Habilitacao(hab, ing, 8, {8})
        ' Two unjustified periods on 3/2, inside the range.
        Falta(linhaPt, #2/3/2026#, 1, 1, 2)
        ' A justified absence on 27/3, the last day of the range, is expected to count, so the end
        ' date is inclusive.
        Falta(linhaPt, #3/27/2026#, 4, 1)
        ' An absence on 1/4 falls after the range and must not raise Português' unjustified count
        ' above 2.
        Falta(linhaPt, #4/1/2026#, 1, 1)

        Dim ficha = _service.FichaInformacao(rui, 2025, #1/5/2026#, #3/27/2026#, _turma)
        ' Expected Português row: module grades 12 and 14,5, a third module slot shown as "--", 2
        ' unjustified and 1 justified periods. Inglês shows its single grade 8 and no absences.
        Assert.Equal({"Rui|123|Inglês|Mod. 1|8|--|--|0|0", "Rui|123|Português|Mod. 1|12|14,5|--|2|1"},
                     Linhas(ficha, "Nome", "NumProcesso", "Disciplina", "Campo1", "Campo23", "Campo24", "Campo25", "FaltasInjustificadas", "FaltasJustificadas").OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub TermsSheetListsModulesWithOrWithoutEquivalence()
        Dim pt = Disciplina("Português")
        Dim ing = Disciplina("Inglês")
        Dim rui = Aluno("Rui", 123)
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", rui)
        ' Inglês has no modules and is expected to produce no row.
        Habilitacao(hab, ing, 0, {})
        Habilitacao(hab, pt, 13, {12, 0})
        Dim colunas = {"NomeAluno", "NumProcesso", "Disciplina", "DesignacaoModulo", "Classificacao", "ClassificacaoFinal", "Data", "NumTermo", "NumModulos"}

        ' Module 2 has grade 0, so it shows "--" and an empty date, while module 1 keeps its grade
        ' and 15/01/2026. Both rows repeat the final grade 13 and the module count 2.
        Assert.Equal({"Rui|123|Português|Módulo 1|12|13|15/01/2026|2|2", "Rui|123|Português|Módulo 2|--|13||2|2"},
                     Linhas(_service.GeraTermosAluno(hab, rui, False), colunas))
        ' With the last argument True, the first module's grade gets the " (Equi.)" suffix.
        Assert.Equal("12 (Equi.)", _service.GeraTermosAluno(hab, rui, True).Rows(0)("Classificacao"))
    End Sub

    <Fact>
    Public Sub BiographicalRecordRunsAndReturnsNothing()
        Dim rui = Aluno("Rui", 123)
        Matricula(rui)
        ' With only a student and an enrolment row, the call is expected to return Nothing.
        Assert.Null(_service.ImprimeRegistoBiograficoAluno(rui))
    End Sub

    <Fact>
    Public Sub EnrolmentDeclarationListsSubjectsOfActiveLines()
        Turma()
        Dim mat = Matricula(Aluno("Rui", 123))
        Linha(mat, Oferta(Disciplina("Português"), 1), 6)
        Linha(mat, Oferta(Disciplina("Inglês"), 2), 7)
        Linha(mat, Oferta(Disciplina("Física"), 3), 2)

        ' Lines with status 6 and 7 are listed and the status-2 Física line is dropped; the class
        ' label is expected as "10º A".
        Assert.Equal({"Inglês|10º A", "Português|10º A"}, Linhas(_service.ImprimirMapa008(mat), "Disciplinas", "Turma").OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub SubjectsInUseInNonOfficialCourses()
        Turma()
        Dim mat = Matricula(Aluno("Rui", 123))
        Dim pt = Disciplina("Português", "PT")
        Linha(mat, Oferta(pt, 1))
        Linha(mat, Oferta(Disciplina("Inglês"), 2))
        ' Alemão is offered but has no enrolment line, so it must not be listed.
        Oferta(Disciplina("Alemão"), 3)
        Turma(oficial:=True)
        ' Física is in the official course created by the second Turma call, so it is left out
        ' even though it has an enrolment line.
        Linha(mat, Oferta(Disciplina("Física", "FQ"), 1))

        Dim lista = _service.DaListaDisciplinasEmCursoNaoOficial()
        ' Nome is the short code when one is set ("PT") and the full name when the code is empty
        ' ("Inglês").
        Assert.Equal({"Inglês", "PT"}, lista.Select(Function(d) d.Nome).OrderBy(Function(s) s))
        Dim dtoPt = lista.Single(Function(d) d.IDDisciplina = pt)
        ' Chave joins the subject key and the option group with "#", so group 0 gives "<key>#0".
        Assert.Equal(pt & "#0", dtoPt.Chave)
        ' Passing True makes Nome the full name, so Português appears by name.
        Assert.Contains("Português", _service.DaListaDisciplinasEmCursoNaoOficial(True).Select(Function(d) d.Nome))
    End Sub
    <Fact>
    Public Sub MinuteGivesItsAgendaOrItsAttendeesWithTheDeliberations()
        Turma()
        Dim ana = Insert("Ident", "D_Professor", "Nome", "Ana")
        Dim rui = Insert("Ident", "D_Professor", "Nome", "Rui")
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(Disciplina("Português"), 1), "FK_Professor", rui, "Activo", True)
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(Disciplina("Inglês"), 2), "FK_Professor", ana, "Activo", True)
        Dim acta = Insert("Recorrente", "M_EquipaPedagogicaActas", "Acta", "Aprovado o plano")
        Insert("Recorrente", "M_EquipaPedagogicaActasOrdemTrabalhos", "FK_EquipaPedagogicaActas", acta, "OrdemTrabalhos", "Ponto 1")
        Insert("Recorrente", "M_EquipaPedagogicaActasOrdemTrabalhos", "FK_EquipaPedagogicaActas", acta, "OrdemTrabalhos", "Ponto 2")
        Insert("Recorrente", "M_EquipaPedagogicaActasOutrosElementos", "FK_EquipaPedagogicaActas", acta, "Disciplina", "Psicologia", "Professor", "Carla")
        Dim actaCurso = Insert("Recorrente", "M_ActasDireccaoCurso", "Acta", "Curso revisto")
        Insert("Recorrente", "M_ActasDireccaoCursoOrdemTrabalhos", "FK_ActaDireccaoCurso", actaCurso, "OrdemTrabalhos", "Ponto único")

        ' With the third argument True, only the agenda points come back, in insertion order with
        ' an empty point number.
        Assert.Equal({"|Ponto 1", "|Ponto 2"}, Linhas(_service.ImprimirActas(acta, _turma, True, True, True), "NumeroPonto", "DescricaoPonto"))
        ' With False, the class's teachers come back in offer order, each under their subject,
        ' followed by the minute's other members, and each row carries the minute text.
        Assert.Equal({"Português|Rui|Aprovado o plano", "Inglês|Ana|Aprovado o plano", "Psicologia|Carla|Aprovado o plano"},
                     Linhas(_service.ImprimirActas(acta, _turma, False, True, True), "Disciplina", "Docente", "AssuntosDeliberacoes"))
        ' The fourth argument, False here, switches to the course-direction minute tables.
        Assert.Equal({"|Ponto único"}, Linhas(_service.ImprimirActas(actaCurso, _turma, True, False, False), "NumeroPonto", "DescricaoPonto"))
        ' The course-direction minute has no other members, so only the class's two teachers are
        ' listed.
        Assert.Equal({"Português|Rui|Curso revisto", "Inglês|Ana|Curso revisto"},
                     Linhas(_service.ImprimirActas(actaCurso, _turma, False, False, False), "Disciplina", "Docente", "AssuntosDeliberacoes"))
    End Sub

    ' A course-direction minute lists each teacher once, under the first subject they teach actively in any class
    ' of the course that year: an inactive (replaced) assignment met earlier must not hide them.
    <Fact>
    Public Sub CourseMinuteListsTeachersOnceUnderTheirFirstActiveSubject()
        Turma()
        Dim pt = Disciplina("Português")
        Dim ana = Insert("Ident", "D_Professor", "Nome", "Ana")
        Dim rui = Insert("Ident", "D_Professor", "Nome", "Rui")
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(pt, 1), "FK_Professor", ana, "Activo", False)
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(Disciplina("Inglês"), 2), "FK_Professor", ana, "Activo", True)
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(Disciplina("Latim"), 3), "FK_Professor", rui, "Activo", True)
        ' Class A's key is kept, then _turma is pointed at a new class B in the same course, so
        ' the next Oferta belongs to B.
        Dim turmaA = _turma
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "B", "AnoLectivo", 2025, "FK_Ano", 14)
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", Oferta(pt, 1), "FK_Professor", rui, "Activo", True)
        Dim acta = Insert("Recorrente", "M_ActasDireccaoCurso", "Acta", "")

        ' With the last argument False, the list covers every class of the course. Rui comes first
        ' under Português from class B, and Ana's inactive Português in class A is skipped,
        ' leaving her under Inglês.
        Assert.Equal({"Português|Rui", "Inglês|Ana"}, Linhas(_service.ImprimirActas(acta, turmaA, False, False, False), "Disciplina", "Docente"))
        ' With the last argument True, only class A counts, so Rui appears under Latim and Ana
        ' under Inglês.
        Assert.Equal({"Inglês|Ana", "Latim|Rui"}, Linhas(_service.ImprimirActas(acta, turmaA, False, False, True), "Disciplina", "Docente"))
    End Sub

    ''' <summary>
    ''' The status keys are set explicitly so that the numbers passed to Linha match. The
    ''' abbreviations appear as the exam Regime (P or NP) and the descriptions in Turma columns such
    ''' as "A##Matriculado".
    ''' </summary>
    Private Shared Sub Situacoes()
        Insert("Recorrente", "C_SituacaoMatricula", "PK_SituacaoMatricula", 2, "Abreviatura", "AM", "Descricao", "Anulada")
        Insert("Recorrente", "C_SituacaoMatricula", "PK_SituacaoMatricula", 6, "Abreviatura", "P", "Descricao", "Matriculado")
        Insert("Recorrente", "C_SituacaoMatricula", "PK_SituacaoMatricula", 7, "Abreviatura", "NP", "Descricao", "Avaliado")
    End Sub

    ' Listed by name; a module situation set for the period (module 2 of 3 in period 2) replaces the line's status.
    <Fact>
    Public Sub StudentsOfTheYearWithClassAndStatusByName()
        Situacoes()
        Turma()
        Dim pt = Disciplina("Português")
        Dim ofPt = Oferta(pt, 1)
        Dim rui = Aluno("Rui", 3)
        Dim ana = Aluno("Ana", 1)
        Dim mRui = Matricula(rui)
        Linha(mRui, ofPt)
        Linha(mRui, Oferta(Disciplina("Inglês"), 2))
        Linha(Matricula(ana), ofPt)
        ' Eva's only line has status 2 (Anulada), and she is expected to be missing from the list.
        Linha(Matricula(Aluno("Eva", 2)), ofPt, 2)
        ' Ana's module 2 has situation 7, which for period 2 replaces her line's status and shows
        ' "Avaliado".
        Habilitacao(Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", ana), pt, 0, {10, 11, 12}, situacaoModulo2:=7)

        ' Rows are ordered by name, with the process number in Numero and "class##status" in
        ' Turma.
        Assert.Equal({"1|Ana|A##Avaliado", "3|Rui|A##Matriculado"}, Linhas(_service.ImprimirMapa24(pt, 2025, 2), "Numero", "Nome", "Turma"))
        ' Subject 0 lists every subject line, so Rui appears twice, once for Português and once
        ' for Inglês.
        Assert.Equal({"Ana", "Rui", "Rui"}, Linhas(_service.ImprimirMapa24(0, 2025, 2), "Nome"))
        ' An unknown key such as 999 still gets an entry, one with IsNew set, rather than being
        ' left out of the dictionary.
        Dim ident = ImpressoesServicesNew.DaIdentAlunos(New List(Of Integer) From {ana, 999})
        Assert.Equal("Ana", ident(ana).Nome)
        Assert.True(ident(999).IsNew)
    End Sub

    ' Português recovery exam (modules "1,2", with an oral part): Rui passed (P), Ana failed (NP), Eva (no
    ' enrolment in the subject) missed it; only Rui is admitted to the oral.
    Private Function ExamePortugues() As Integer
        Situacoes()
        Turma()
        Dim pt = Disciplina("Português")
        Dim ofPt = Oferta(pt, 1)
        Dim exame = Insert("Recorrente", "M_ExameRecuperacao", "FK_EpocaRecuperacao", 1, "FK_Disciplina", pt, "FK_GrupoOpcaoDisciplinar", 0,
                           "IDsModulos", "1,2", "SujeitoExameOral", True, "SalaExOral", "Sala 5")
        Dim rui = Aluno("Rui", 3)
        Linha(Matricula(rui), ofPt, 6)
        Insert("Recorrente", "M_InscricaoExame", "FK_ExameRecuperacao", exame, "FK_Aluno", rui, "Nota", 12, "NotaEscrita", 13, "NotaOral", 11,
               "Faltou", False, "AdmitidoExameOral", True, "DataAvaliacao", #6/20/2026#)
        Dim ana = Aluno("Ana", 1)
        Linha(Matricula(ana), ofPt, 7)
        Insert("Recorrente", "M_InscricaoExame", "FK_ExameRecuperacao", exame, "FK_Aluno", ana, "Nota", 9.4, "NotaEscrita", 9.4, "Faltou", False, "AdmitidoExameOral", False)
        ' Eva is registered for the exam but has no enrolment line in the subject, so her class
        ' and status show as "--".
        Insert("Recorrente", "M_InscricaoExame", "FK_ExameRecuperacao", exame, "FK_Aluno", Aluno("Eva", 20), "Faltou", True, "AdmitidoExameOral", False)
        Return exame
    End Function

    <Fact>
    Public Sub RecoveryExamListsRoomsGradeSheetResultsAndOralList()
        Dim exame = ExamePortugues()
        For Each sala In {"Sala 1", "Sala 2", "Sala 3"}
            ' Three rooms, each with capacity 2 in the "Lutacao" column.
            Insert("Recorrente", "M_SalaNoExame", "FK_ExameRecuperacao", exame, "FK_SalaParaExame", Insert("Recorrente", "C_SalaParaExame", "Designacao", sala), "Lutacao", 2)
        Next

        ' Three candidates sorted by name fill rooms in order: Ana and Eva take Sala 1's two
        ' places and Rui goes to Sala 2. Sala 3 stays empty, so only two tables come back.
        Dim salas = _service.ImprimirMapa25(1, "Português", "1,2", "", 2025, 2)
        Assert.Equal(2, salas.Count)
        Assert.Equal({"1|Ana|A##Avaliado|Sala 1", "20|Eva|--##--|Sala 1"}, Linhas(salas(0), "Numero", "Nome", "Turma", "Sala"))
        Assert.Equal({"3|Rui|A##Matriculado|Sala 2"}, Linhas(salas(1), "Numero", "Nome", "Turma", "Sala"))

        Dim colunas = {"NumeroProcesso", "Nome", "Regime", "Turma", "ClassOral", "ClassEscrita", "ClassFinal", "Data"}
        ' The grade sheet sorts by process number as text ("1", "20", "3"). Regime is the line
        ' status abbreviation. Eva, who missed the exam, shows written grade 0 and "Faltou" as her
        ' final grade.
        Assert.Equal({"1|Ana|NP|A||9,4|9,4|", "20|Eva||||0|Faltou|", "3|Rui|P|A|11|13|12|20/06/2026"},
                     Linhas(_service.ImprimirMapa26(1, "Português", "1,2", "", 2025, True, False, "", 2), colunas))
        ' The results map writes the outcome in Data. 9,4 is "Não Aprovado", a missing oral grade
        ' is "--", and Eva's absent oral is "F" with the outcome "Faltou".
        Assert.Equal({"1|Ana|NP|A|--|9,4|9,4|Não Aprovado", "3|Rui|P|A|11|13|12|Aprovado", "20|Eva|||--|F|--|Faltou"},
                     Linhas(_service.ImprimirMapa28(1, "Português", "1,2", "", 2025, False, True, "", 2, True), colunas))
        ' The oral list keeps only Rui, the one candidate admitted to the oral, and places him in
        ' the exam's oral room.
        Assert.Equal({"3|Rui|A##Matriculado|Sala 5"}, Linhas(_service.ImprimirMapa34(1, "Português", "1,2", "", 2025, 2), "Numero", "Nome", "Turma", "Sala"))
    End Sub
    ' A name suffix picks the option group's exam (" (Esp. 12)" = 43; no suffix = 0); the regime filter keeps P or NP
    ' rows; a final grade of 9.5 passes; a missed oral marks the oral "F" and, without sitFaltou, fails.
    <Fact>
    Public Sub SuffixPicksTheGroupsExamAndRegimeFiltersTheResults()
        Situacoes()
        Turma()
        Dim mat = Disciplina("Matemática")
        Dim ofMat = Oferta(mat, 1)
        Dim exame = Insert("Recorrente", "M_ExameRecuperacao", "FK_EpocaRecuperacao", 1, "FK_Disciplina", mat, "FK_GrupoOpcaoDisciplinar", 43,
                           "IDsModulos", "4", "SujeitoExameOral", True)
        ' Both students have process number 1; Rui's line status 6 gives regime P and Ana's 7
        ' gives NP.
        For Each a In {("Rui", 6), ("Ana", 7)}
            Dim id = Aluno(a.Item1, 1)
            Linha(Matricula(id), ofMat, a.Item2)
            ' Only Rui is marked as having missed the oral.
            Insert("Recorrente", "M_InscricaoExame", "FK_ExameRecuperacao", exame, "FK_Aluno", id, "Nota", 9.5, "NotaEscrita", 9.5, "NotaOral", 9.5,
                   "Faltou", False, "FaltouOral", a.Item1 = "Rui")
        Next
        Dim colunas = {"Nome", "Regime", "ClassOral", "ClassFinal", "Data"}

        Assert.Equal({"Ana|NP|9,5|9,5|Aprovado"}, Linhas(_service.ImprimirMapa28(1, "Matemática (Esp. 12)", "4", "", 2025, False, False, "NP", 1, False), colunas))
        Assert.Equal({"Rui|P|F|--|Não Aprovado"}, Linhas(_service.ImprimirMapa28(1, "Matemática (Esp. 12)", "4", "", 2025, False, False, "P", 1, False), colunas))
        ' A name without a suffix looks for the group-0 exam, and this exam is in group 43, so
        ' nothing is found.
        Assert.Empty(_service.ImprimirMapa26(1, "Matemática", "4", "", 2025, False, False, "", 1).Rows)
        ' The " (Esp. 10/11)" suffix maps to a group other than 43, so the room list comes back
        ' empty.
        Assert.Empty(_service.ImprimirMapa25(1, "Matemática (Esp. 10/11)", "4", "", 2025, 1))
    End Sub
End Class
