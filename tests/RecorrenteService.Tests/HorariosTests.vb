''' <summary>
''' Tests timetable reads, edits and printouts of `HorariosService` and `ImpressoesServicesNew`
''' against the database. `NovaTurma` builds a class for school year 2025 with period times,
''' curricular offerings and shift offerings. `Oferta` and `Aula` read the class key from `_turma`,
''' so `NovaTurma` or a direct assignment to `_turma` must come first. Each test inserts lessons
''' with `Aula` and then checks the service's lists, its weekly grid indexed by period and weekday,
''' or rows read back through `Aulas`, which renders every lesson of all classes as "MM-dd/period"
''' in date and period order.
''' </summary>
Public Class HorariosTests
    Inherits DbTest

    Private ReadOnly _service As New HorariosService()
    ''' <summary>
    ''' A Monday; `Semana` and the grid's weekday columns count from it.
    ''' </summary>
    Private ReadOnly _segunda As New Date(2026, 3, 2)
    Private _turma, _ocMat, _ocPor, _t1, _t2, _tPor As Integer

    ''' <summary>Class 10A of school year 2025: Matemática in shifts 1 and 2, Português whole-class (shift 0); periods 1 and 2 have times.</summary>
    Private Sub NovaTurma()
        Dim ano = Insert("Recorrente", "C_AnoLectivo", "Ano", 2025)
        ' Period 1's times are stored as "8:30" and "09:20:00" while period 2's are "09:30" and
        ' "10:20"; `DaHorarioDia` is expected to return both as "hh:mm". No period 3 times exist.
        Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", ano, "Tempo", 1, "HoraInicio", "8:30", "HoraTermo", "09:20:00")
        Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", ano, "Tempo", 2, "HoraInicio", "09:30", "HoraTermo", "10:20")
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "10A", "AnoLectivo", 2025, "FK_Ano", 14)
        _ocMat = Oferta("Matemática", "MAT", 4)
        _ocPor = Oferta("Português", "POR", 3)
        _t1 = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", _ocMat, "Numero", 1)
        _t2 = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", _ocMat, "Numero", 2)
        _tPor = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", _ocPor, "Numero", 0)
    End Sub

    Private Function Oferta(nome As String, sigla As String, carga As Double) As Integer
        Dim disciplina = Insert("Recorrente", "C_Disciplina", "NomeExtenso", nome, "Sigla", sigla)
        ' Every offering uses course key 1.
        Dim matriz = Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", 1, "FK_Disciplina", disciplina, "FK_ComponenteFormacao", 1)
        Return Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", matriz, "CargaHoraria", carga)
    End Function

    Private Function Aula(dia As Date, tempo As Integer, turno As Integer, oferta As Integer, Optional sala As Integer = 0) As Integer
        ' A `sala` of 0 means no room. A `turno` of 0 marks a lesson of the whole offering rather
        ' than of one shift.
        Return Insert("Recorrente", "M_HorarioDatas", "FK_Turma", _turma, "Data", dia, "TempoLectivo", tempo, "FK_OfertaTurno", turno, "FK_OfertaCurricular", oferta, "FK_Sala", sala)
    End Function

    Private Function Semana(segunda As Date) As List(Of Date)
        ' Six days, Monday to Saturday, matching the grid's columns from `Segunda` to `Sabado`.
        Return Enumerable.Range(0, 6).Select(Function(i) segunda.AddDays(i)).ToList()
    End Function

    Private Function Aulas(Optional desde As String = "2000-01-01") As List(Of String)
        ' `desde` is compared to `Data` as text in year-month-day form. Rows of every class are
        ' returned, not only `_turma`'s.
        Return Rows("Recorrente", "SELECT Data, TempoLectivo FROM M_HorarioDatas WHERE Data >= '" & desde & "' ORDER BY Data, TempoLectivo").Rows.Cast(Of DataRow) _
            .Select(Function(r) CDate(r(0)).ToString("MM-dd") & "/" & CStr(r(1))).ToList()
    End Function

    <Fact>
    Public Sub LessonsOfAClassOnADay()
        NovaTurma()
        Dim prof = Insert("Ident", "D_Professor", "Nome", "Rui Lopes")
        ' Only shift 1 of Matemática and Português have a teacher. The Tuesday lesson is outside
        ' the day asked for.
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", _t1, "FK_Professor", prof, "Activo", True)
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", _tPor, "FK_Professor", prof, "Activo", True)
        Dim sala = Insert("Recorrente", "C_Sala", "Abreviatura", "S1", "Sala", "Sala 1")
        Aula(_segunda, 2, _t1, _ocMat, sala)
        Aula(_segunda, 1, _tPor, _ocPor)
        Aula(_segunda.AddDays(1), 1, _tPor, _ocPor, sala)

        Dim lista = HorariosService.DaHorarioDia(_turma, _segunda, 2025).OrderBy(Function(h) h.HoraInicio).ToList()
        Assert.Equal({"08:30", "09:30"}, lista.Select(Function(h) h.HoraInicio))
        Assert.Equal({"09:20", "10:20"}, lista.Select(Function(h) h.HoraTermo))
        Assert.Equal({"Português", "Matemática"}, lista.Select(Function(h) h.Disciplina))
        ' Português has no room, which gives an empty string rather than `Nothing`.
        Assert.Equal({"", "S1"}, lista.Select(Function(h) h.Sala))
        Assert.Equal("Rui Lopes", lista(1).Professor)
        Assert.Equal(1, lista(1).NumeroTurno)
        Assert.Equal(_segunda, lista(1).Dia)
    End Sub

    <Fact>
    Public Sub LessonsWithoutTeacherOrPeriodTimesAndUnknownYearsGiveNothing()
        NovaTurma()
        ' Teacher key 5 has no `D_Professor` row, so Português's teacher reads back as `Nothing`.
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", _tPor, "FK_Professor", 5, "Activo", True)
        ' Shift 1 has no teacher row and period 3 has no times; the test expects both lessons to
        ' be dropped, which leaves only period 2.
        Aula(_segunda, 1, _t1, _ocMat)
        Aula(_segunda, 3, _tPor, _ocPor)
        Aula(_segunda, 2, _tPor, _ocPor)

        Dim h = Assert.Single(HorariosService.DaHorarioDia(_turma, _segunda, 2025))
        Assert.Equal("09:30", h.HoraInicio)
        Assert.Null(h.Professor)
        ' No `C_AnoLectivo` row exists for 2024, so its period times are missing and the list is
        ' empty.
        Assert.Empty(HorariosService.DaHorarioDia(_turma, _segunda, 2024))
    End Sub

    <Fact>
    Public Sub SubjectChoicesAndWeeklyGrid()
        NovaTurma()
        ' An offering with a hourly load of 0 is expected to be absent from the choices.
        Oferta("Educação Física", "EF", 0)
        Dim escolhas = _service.DaListaDisciplinasPorTurmaParaHorario(_turma)
        ' A shifted offering gives one entry per shift plus a "T. Turnos" entry with shift key 0.
        ' An offering with only shift 0 gives a plain name.
        Assert.Equal({"Matemática (T. Turnos)", "Matemática (T1)", "Matemática (T2)", "Português"}, escolhas.Select(Function(d) d.Nome).OrderBy(Function(n) n))
        Assert.Equal(0, escolhas.Single(Function(d) d.Nome.Contains("T. Turnos")).IDOfertaTurno)
        Assert.Equal(_t2, escolhas.Single(Function(d) d.Nome.EndsWith("(T2)")).IDOfertaTurno)
        Assert.Equal(_ocPor, escolhas.Single(Function(d) d.Nome = "Português").IDOfertaCurricular)

        Dim sala = Insert("Recorrente", "C_Sala", "Abreviatura", "B2")
        Aula(_segunda, 1, _tPor, _ocPor, sala)
        Aula(_segunda, 2, _t1, _ocMat)
        Aula(_segunda, 2, _t2, _ocMat, sala)
        ' A lesson with shift key 0 shows the plain acronym "MAT", without a shift suffix.
        Aula(_segunda.AddDays(3), 1, 0, _ocMat)
        ' This lesson falls in the next week, outside `Semana(_segunda)`, so the grid has no
        ' Monday entry for it.
        Aula(_segunda.AddDays(7), 1, _tPor, _ocPor)

        Dim grelha = _service.DaListaHorario(2025, _turma, Semana(_segunda), _segunda, _segunda.AddDays(90))
        ' The grid has one row per period with times, so periods 1 and 2 only.
        Assert.Equal({1, 2}, grelha.Select(Function(s) s.Tempo))
        Dim p1 = grelha(0).Segunda.DetalhesHorario.Single()
        Assert.Equal("POR", p1.SiglaDisciplina)
        Assert.Equal("B2", p1.AbreviaturaSala)
        Assert.Equal({"MAT T(1)", "MAT T(2)"}, grelha(1).Segunda.DetalhesHorario.Select(Function(d) d.SiglaDisciplina).OrderBy(Function(s) s))
        Assert.Equal("MAT", grelha(0).Quinta.DetalhesHorario.Single().SiglaDisciplina)
        Assert.Empty(grelha(1).Terca.DetalhesHorario)
        Assert.Equal(_segunda.AddDays(5), grelha(1).Sabado.Data)
    End Sub

    <Fact>
    Public Sub TechnicalOptionSubjectsAreMarkedAndAYearWithoutPeriodsGivesFifteen()
        _turma = Insert("Recorrente", "M_Turma", "AnoLectivo", 2030)
        Dim fis = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Física", "Sigla", "FIS")
        ' This component and option group combination is what makes the names carry the " - F.
        ' Técnica" suffix below.
        Dim matriz = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", fis, "FK_ComponenteFormacao", 14, "FK_GrupoOpcaoDisciplinar", 2)
        Dim oc = Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", matriz, "CargaHoraria", 2)
        Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", oc, "Numero", 1)
        Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", oc, "Numero", 2)

        Assert.Equal({"Física (T. Turnos) - F. Técnica", "Física (T1) - F. Técnica", "Física (T2) - F. Técnica"},
                     _service.DaListaDisciplinasPorTurmaParaHorario(_turma).Select(Function(d) d.Nome).OrderBy(Function(n) n))
        ' Year 2030 has no period rows, and the grid is expected to fall back to 15 empty period
        ' rows.
        Assert.Equal(15, _service.DaListaHorario(2030, _turma, Semana(_segunda), _segunda, _segunda).Count)
    End Sub

    <Fact>
    Public Sub CellsAreSavedOverwrittenAndDeletedByIdDayAndWeekday()
        NovaTurma()
        Dim celula As New DTOHorarioDatas With {.Data = _segunda}
        celula.DetalhesHorario.Add(New DTOHorarioDatasDetalhes(0, _t1, "MAT", 4, "S4", _ocMat))
        ' A detail key of 0 inserts a lesson at period 1 of the cell's date.
        _service.CriarDisciplinaSenaoExistir(celula, _turma, 1)
        Dim pk = CInt(Scalar("Recorrente", "SELECT PK_HorarioDatas FROM M_HorarioDatas"))
        celula.DetalhesHorario(0) = New DTOHorarioDatasDetalhes(pk, _t2, "MAT", 5, "S5", _ocMat)
        ' The same cell, now carrying the saved key, overwrites that row with shift 2, room 5 and
        ' period 2 instead of adding a second row.
        _service.CriarDisciplinaSenaoExistir(celula, _turma, 2)
        Dim linha = Rows("Recorrente", "SELECT FK_OfertaTurno, FK_Sala, TempoLectivo, FK_Turma FROM M_HorarioDatas").Rows.Cast(Of DataRow).Single()
        Assert.Equal({_t2, 5, 2, _turma}, linha.ItemArray.Select(Function(v) CInt(v)))

        _service.ApagaDisciplinaSeNaoChecked(New List(Of Integer) From {pk})
        Assert.Empty(Aulas())

        For Each d In {0, 1, 7, 14, 21}
            ' Lessons at period 1 on days 0, 1, 7, 14 and 21 from Monday, plus period 2 on day 1.
            Aula(_segunda.AddDays(d), 1, _tPor, _ocPor)
        Next
        Aula(_segunda.AddDays(1), 2, _tPor, _ocPor)
        ' Another class's lesson on day 7 must survive both deletions.
        Insert("Recorrente", "M_HorarioDatas", "FK_Turma", _turma + 1, "Data", _segunda.AddDays(7), "TempoLectivo", 1)
        _service.ApagaRegistoDia(_segunda.AddDays(1), _turma, "", Nothing)
        _service.ApagaRegistoDiaDaSemana(_segunda.AddDays(7), _segunda.AddDays(14), _turma, "", Nothing)
        ' Day 1 loses both of its lessons, and days 7 and 14 lose this class's lessons. The
        ' remaining "03-09/1" is the other class's row, and day 21 lies outside the range.
        Assert.Equal({"03-02/1", "03-09/1", "03-23/1"}, Aulas())
    End Sub

    <Fact>
    Public Sub WeekIsCopiedToTheEndOfTermSkippingHolidaysAndSundays()
        NovaTurma()
        Dim segunda As New Date(2026, 4, 20)
        Aula(segunda, 1, _tPor, _ocPor, 3)
        Aula(segunda.AddDays(4), 2, _t1, _ocMat)
        Aula(segunda.AddDays(8), 2, _tPor, _ocPor)
        ' The grid covers the first week only, with Monday period 1 in room 3 and Friday period 2.
        Dim grelha = _service.DaListaHorario(2025, _turma, Semana(segunda), segunda, segunda.AddDays(60))

        _service.CopiaHorarioParaFuturo(grelha, New Date(2026, 5, 8))

        ' 1 May (Friday) is a holiday; the stale lesson of 28 April is replaced by the copy.
        Assert.Equal({"04-20/1", "04-24/2", "04-27/1", "05-04/1", "05-08/2"}, Aulas())
        ' The copied Monday lesson keeps the room of the week it came from.
        Assert.Equal(3, CInt(Scalar("Recorrente", "SELECT FK_Sala FROM M_HorarioDatas WHERE Data = '2026-05-04'")))
    End Sub

    <Fact>
    Public Sub RoomsAreSavedListedUpdatedAndDeletedWhenUnused()
        ' Rooms with key 0 are inserted. The list comes back ordered by abbreviation, so GIN comes
        ' before LAB.
        _service.GravaSalas(New List(Of DTOHorarioSala) From {New DTOHorarioSala(0, "LAB", "Laboratório"), New DTOHorarioSala(0, "GIN", "Ginásio")})
        Dim salas = _service.DaListaDeSalas()
        Assert.Equal({"GIN", "LAB"}, salas.Select(Function(s) s.Abreviatura))
        Dim gin = salas(0).PK_Sala, lab = salas(1).PK_Sala

        ' A room with an existing key is updated in place, name included, and keeps its key.
        _service.GravaSalas(New List(Of DTOHorarioSala) From {New DTOHorarioSala(lab, "LAB1", "Laboratório 1")})
        Assert.Equal({gin & "|GIN", lab & "|LAB1"}, _service.DaListaDeSalas().Select(Function(s) s.PK_Sala & "|" & s.Abreviatura))
        Assert.Equal("Laboratório 1", CStr(Scalar("Recorrente", "SELECT Sala FROM C_Sala WHERE PK_Sala = " & lab)))

        Insert("Recorrente", "M_HorarioDatas", "FK_Turma", 1, "Data", _segunda, "FK_Sala", lab)
        ' A room referenced by a lesson cannot be deleted; an unreferenced one can.
        Assert.False(_service.VerificaPodeApagarSala(lab))
        Assert.True(_service.VerificaPodeApagarSala(gin))
        _service.ApagaSala(gin)
        Assert.Equal({"LAB1"}, _service.DaListaDeSalas().Select(Function(s) s.Abreviatura))
    End Sub

    <Fact>
    Public Sub WeeklyTimetablePrintout()
        NovaTurma()
        Dim ano = CInt(Scalar("Recorrente", "SELECT PK_AnoLectivo FROM C_AnoLectivo"))
        ' Period 3 gets "00:00" times, and the printout is still expected to have only two rows,
        ' so Saturday's period 3 lesson does not appear.
        Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", ano, "Tempo", 3, "HoraInicio", "00:00", "HoraTermo", "00:00")
        Dim a = Insert("Recorrente", "C_Sala", "Abreviatura", "A")
        Dim b = Insert("Recorrente", "C_Sala", "Abreviatura", "B")
        Aula(_segunda, 1, _t1, _ocMat, a)
        Aula(_segunda, 1, _t2, _ocMat, b)
        Aula(_segunda.AddDays(5), 3, _tPor, _ocPor, a)
        Aula(_segunda.AddDays(1), 2, _tPor, _ocPor, b)

        Dim t = (New ImpressoesServicesNew).ImprimirHorario(1, _turma, Semana(_segunda), _segunda, _segunda.AddDays(90))
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal("08:30" & vbCrLf & "09:20", t.Rows(0)("Horas_Intervalo"))
        ' Two lessons in one cell are joined with `vbCrLf`, and the room column lists their rooms
        ' in the same order, so zipping the two lists pairs each lesson with its room.
        Dim mat = CStr(t.Rows(0)("Disciplina_2Feira")).Split({vbCrLf}, StringSplitOptions.None)
        Dim salas = CStr(t.Rows(0)("Sala_2Feira")).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal({"MAT T(1)|A", "MAT T(2)|B"}, mat.Zip(salas, Function(d, s) d & "|" & s).OrderBy(Function(x) x))
        Assert.Equal("POR", t.Rows(1)("Disciplina_3Feira"))
        Assert.Equal("B", t.Rows(1)("Sala_3Feira"))
        ' An empty cell prints as an empty string.
        Assert.Equal("", t.Rows(1)("Disciplina_2Feira"))
    End Sub

    <Fact>
    Public Sub ModuleGradingSheetWithAbsencesUpToTheDate()
        NovaTurma()
        Dim mat = CInt(Scalar("Recorrente", "SELECT PK_Disciplina FROM C_Disciplina WHERE Sigla = 'MAT'"))
        Dim dia As New Date(2026, 3, 10)
        Dim na = Insert("Recorrente", "C_Alineas", "Sigla", "NA", "Descricao", "Não avaliado")
        ' Bruno has grade 0 with the NA item, Ana has grade 14, and Carla's grade is dated the day
        ' before `dia`. Only Ana and Bruno are listed, ordered by number.
        Dim alunos = {Aluno("Bruno", 102, mat, 0, dia, na), Aluno("Ana", 101, mat, 14, dia, 0), Aluno("Carla", 103, mat, 12, dia.AddDays(-1), 0)}
        Falta(alunos(0), New Date(2026, 3, 2), 1, 1, 2)
        Falta(alunos(0), New Date(2026, 2, 27), 1, 1)
        ' Absences dated before the start date or after `dia` are expected not to count toward
        ' Bruno's 2.
        Falta(alunos(0), dia.AddDays(1), 1, 1)
        Falta(alunos(1), dia, 4, 1)
        Falta(alunos(1), New Date(2026, 3, 3), 2, 1)

        Dim t = (New ImpressoesServicesNew).ListaAvaliacoesParaImpresso(mat, 1, dia, New Date(2026, 3, 1), _turma)
        Assert.Equal({"101|Ana|14|1", "102|Bruno|NA|2"}, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("Numero"), r("Nome"), r("Classificacao"), r("Faltas"))))
        ' A grade with an item prints the item's acronym instead of a number, and `Legenda` lists
        ' it as "acronym - description; ".
        Assert.Equal("NA - Não avaliado; ", t.Rows(1)("Legenda"))
    End Sub

    ''' <summary>A student with a module 1 grade of the subject and an enrolment line in the class's Matemática shift 1; returns the enrolment line.</summary>
    Private Function Aluno(nome As String, processo As Integer, disciplina As Integer, nota As Double, data As Date, alinea As Integer) As Integer
        ' Links an `Ident` student to a `Recorrente` record, so the printout can take the name and
        ' number from one database and the grade from the other.
        Dim id = Insert("Ident", "I_IdentAluno", "Nome", nome, "NumeroProcesso", processo)
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", id)
        Dim hd = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", disciplina)
        Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", hd, "FK_Modulo", 1, "Nota", nota, "DataNota", data, "FK_Alinea", alinea)
        Dim matricula = Insert("Recorrente", "M_Matricula", "FK_Aluno", id)
        ' All students enrol in shift 1 of Matemática.
        Return Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", matricula, "FK_OfertaTurno", _t1)
    End Function

End Class
