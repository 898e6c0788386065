''' <summary>
''' Report data: absences, summaries, behaviour, class lists, pickers. Every test starts on one class "A" of year 10 (Fk_Ano 14), school year 2025: Matemática
''' in two shifts (T1 taught by Maria, T2 by João) and Português in one shift (Maria). Ana (process 101, order 1) is in
''' T1 and Português, Rui (102, order 2) in T2 and Português.
''' </summary>
Public Class ImpressoesTests
    Inherits DbTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the constructor's data is inserted again
    ''' before every test.
    ''' </summary>
    Private ReadOnly _service As New ImpressoesServicesNew()
    ''' <summary>
    ''' These keys are assigned only in the constructor, which is why they can be ReadOnly.
    ''' </summary>
    Private ReadOnly _turma, _mat, _por, _matrizMat, _matrizPor, _ocMat, _ocPor, _t1, _t2, _tPor As Integer
    Private ReadOnly _maria, _joao, _ana, _rui, _mAna, _mRui, _anaMat, _anaPor, _ruiMat, _ruiPor As Integer

    Public Sub New()
        ' Year 14 is named "10"; the expected "10º" and "1(10) A" labels depend on this row.
        Insert("Recorrente", "C_NomeAnoEscolar", "PK_NomeAnoEscolar", 14, "Designacao", "10")
        Insert("Recorrente", "C_TipoFalta", "PK_TipoFalta", 1, "Letra", "I")
        Insert("Recorrente", "C_TipoFalta", "PK_TipoFalta", 4, "Letra", "J")
        ' Each "key:abbreviation" pair is split at the colon. Status 1 ("M") is the Linha default,
        ' 5 ("An") is used for an extra line, and the abbreviations show up in the class relation
        ' columns.
        For Each s In {"1:M", "3:NA", "5:An", "6:Ap", "7:Ex"}
            Insert("Recorrente", "C_SituacaoMatricula", "PK_SituacaoMatricula", CInt(s.Split(":"c)(0)), "Abreviatura", s.Split(":"c)(1))
        Next
        _maria = Insert("Ident", "D_Professor", "Nome", "Maria Silva", "NomeReduzido", "M. Silva")
        _joao = Insert("Ident", "D_Professor", "Nome", "João Reis", "NomeReduzido", "J. Reis")
        ' João is the class director, which is why the subject picker gives him every subject.
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "A", "AnoLectivo", 2025, "FK_Ano", 14, "FK_ProfessorDirectorTurma", _joao)
        _mat = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Matemática", "Sigla", "MAT")
        _por = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Português", "Sigla", "POR")
        ' The curriculum rows have no course, and Ordem sets Matemática first and Português
        ' second.
        _matrizMat = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", _mat, "FK_GrupoOpcaoDisciplinar", 0, "Ordem", 1)
        _matrizPor = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", _por, "FK_GrupoOpcaoDisciplinar", 0, "Ordem", 2)
        _ocMat = Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", _matrizMat)
        _ocPor = Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", _matrizPor)
        _t1 = Turno(_ocMat, 1, _maria)
        _t2 = Turno(_ocMat, 2, _joao)
        _tPor = Turno(_ocPor, 1, _maria)
        ' Born 20 years and one day ago, so Ana is 20. Rui's 30th birthday is tomorrow, so he is
        ' 29, which matches the expected ages.
        _ana = Insert("Ident", "I_IdentAluno", "Nome", "Ana Maria Sousa", "NumeroProcesso", 101, "Nascimento", Date.Today.AddYears(-20).AddDays(-1))
        _rui = Insert("Ident", "I_IdentAluno", "Nome", "Rui Costa", "NumeroProcesso", 102, "Nascimento", Date.Today.AddYears(-30).AddDays(1))
        ' The order numbers 1 and 2 are the Num_Ordem values the class map expects.
        _mAna = Insert("Recorrente", "M_Matricula", "FK_Aluno", _ana, "NumeroOrdemTurma", 1)
        _mRui = Insert("Recorrente", "M_Matricula", "FK_Aluno", _rui, "NumeroOrdemTurma", 2)
        _anaMat = Linha(_mAna, _t1)
        _anaPor = Linha(_mAna, _tPor)
        _ruiMat = Linha(_mRui, _t2)
        _ruiPor = Linha(_mRui, _tPor)
    End Sub

    Private Shared Function Turno(oferta As Integer, numero As Integer, professor As Integer) As Integer
        Dim id = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", oferta, "Numero", numero)
        ' Each shift gets exactly one active teacher, and Maria teaches two shifts.
        Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", id, "FK_Professor", professor, "Activo", True)
        Return id
    End Function

    ''' <summary>
    ''' The default status is 1, the "M" abbreviation the class relation expects for ordinary lines.
    ''' </summary>
    Private Shared Function Linha(matricula As Integer, turno As Integer, Optional situacao As Integer = 1) As Integer
        Return Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", matricula, "FK_OfertaTurno", turno, "FK_SituacaoMatricula", situacao)
    End Function

    ' One absence of type tipo (1 = I, 4 = J) in each of the given periods of the day.
    <Fact>
    Public Sub AbsenceNoticeGivesOneRowPerSubjectWithTotalsAndDates()
        ' Two unjustified periods on the first day of the range.
        Falta(_anaMat, New Date(2026, 2, 13), 1, 1, 2)
        Falta(_anaMat, New Date(2026, 2, 20), 4, 3)
        ' The last day of the range, 28/2, is expected to be included.
        Falta(_anaPor, New Date(2026, 2, 28), 1, 4)
        ' 1/3 is after the range and must not appear.
        Falta(_anaPor, New Date(2026, 3, 1), 1, 1)
        ' An extra Matemática line in T2 with status 5. Its absence is absent from the expected
        ' total of 3.
        Falta(Linha(_mAna, _t2, 5), New Date(2026, 2, 16), 1, 1)

        Dim dt = _service.ImprimirComunicadoFaltasAluno(_ana, _mAna, New Date(2026, 2, 13), New Date(2026, 2, 28))

        Assert.Equal({"Matemática", "Português"}, Coluna(dt, "Disciplina"))
        Assert.Equal({"3", "1"}, Coluna(dt, "TotalFaltas"))
        Assert.Equal({"2", "1"}, Coluna(dt, "FaltasInjustificadas"))
        ' Each period is listed separately with its type letter, in date order, joined by " ; ".
        Assert.Equal("13/02/2026[I] ; 13/02/2026[I] ; 20/02/2026[J]", dt.Rows(0)("DiasFaltas"))
        Assert.Equal("28/02/2026[I]", dt.Rows(1)("DiasFaltas"))
    End Sub

    <Fact>
    Public Sub MonthMapCountsUnjustifiedPeriodsPerDay()
        Falta(_anaMat, New Date(2026, 2, 3), 1, 1, 2)
        Falta(_anaPor, New Date(2026, 2, 3), 4, 3)
        Falta(_ruiMat, New Date(2026, 2, 13), 1, 1)
        ' 23 day slots: days 3 and 13, then 21 "0" entries. The expected counts treat those "0"
        ' slots as unused days.
        Dim dias = New List(Of String) From {"3", "13"}
        dias.AddRange(Enumerable.Repeat("0", 21))

        Dim dt = _service.ImprimirMapa069(_turma, 2, dias, 2026)

        Assert.Equal({"Ana Maria Sousa", "Rui Costa"}, Coluna(dt, "Nome"))
        ' Slot 1 is day 3: Ana's two unjustified periods count, and her justified period in
        ' Português does not.
        Assert.Equal({"2", "0"}, Coluna(dt, "FI_1"))
        Assert.Equal({"0", "1"}, Coluna(dt, "FI_2"))
        Assert.Equal({"0", "0"}, Coluna(dt, "FI_3"))
        ' Of the two real days, each student has one without unjustified absences: day 13 for Ana
        ' and day 3 for Rui.
        Assert.Equal({"1", "1"}, Coluna(dt, "NumDiasSemFaltas"))
        Assert.Equal({"101", "102"}, Coluna(dt, "NumProcesso"))
    End Sub

    <Fact>
    Public Sub ClassMapCountsAbsencesPerSubjectAndType()
        Falta(_anaMat, New Date(2026, 2, 13), 1, 1, 2)
        Falta(_anaMat, New Date(2026, 2, 16), 4, 1)
        ' The Português absence on 10/1 falls before the range and shows as "-".
        Falta(_anaPor, New Date(2026, 1, 10), 1, 1)
        Dim disciplinas = New List(Of DTODisciplinasDaTurma) From {
            New DTODisciplinasDaTurma(_ocMat, _mat, 0, "MAT", 0, 0, 0, _matrizMat, 1, "", 0),
            New DTODisciplinasDaTurma(_ocPor, _por, 0, "POR", 0, 0, 0, _matrizPor, 2, "", 0)}

        Dim dt = _service.DaListaFaltasAlunoTurma(disciplinas, _turma, New Date(2026, 2, 1), New Date(2026, 2, 28))

        Assert.Equal({"Ana Maria Sousa", "Rui Costa"}, Coluna(dt, "Nome"))
        ' FI and FJ columns are numbered by subject position in the list, and zero counts print as
        ' "-".
        Assert.Equal({"2", "-"}, Coluna(dt, "FI1"))
        Assert.Equal({"1", "-"}, Coluna(dt, "FJ1"))
        Assert.Equal({"-", "-"}, Coluna(dt, "FI2"))
        Assert.Equal({"1", "2"}, Coluna(dt, "Num_Ordem"))
        Assert.Equal({"101", "102"}, Coluna(dt, "Num_Processo"))
    End Sub

    <Fact>
    Public Sub ClassMapKeepsAStudentWhoseAbsencesAllFallOutsideTheRange()
        Falta(_ruiMat, New Date(2026, 1, 13), 1, 1)
        Falta(_ruiPor, New Date(2026, 1, 14), 4, 2)
        Dim disciplinas = New List(Of DTODisciplinasDaTurma) From {New DTODisciplinasDaTurma(_ocMat, _mat, 0, "MAT", 0, 0, 0, _matrizMat, 1, "", 0)}

        ' Rui has absences, but all of them are outside February; he is still expected to be
        ' listed, with "-".
        Dim dt = _service.DaListaFaltasAlunoTurma(disciplinas, _turma, New Date(2026, 2, 1), New Date(2026, 2, 28))

        Assert.Equal({"Ana Maria Sousa", "Rui Costa"}, Coluna(dt, "Nome"))
        Assert.Equal({"-", "-"}, Coluna(dt, "FI1"))
    End Sub

    ' Summaries on 13/02: Maria's T1 lesson in period 1 and João's T2 lesson in period 2. Ana misses period 1 of T1;
    ' Rui misses period 1 of T2, when his shift had no lesson.
    Private Sub Sumarios()
        ' Two period rows with numbers 1 and 2, returned as keys for the summaries.
        Dim anoLectivo = Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", 1, "Tempo", 1)
        Dim tempo2 = Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", 1, "Tempo", 2)
        Dim dia = New Date(2026, 2, 13)
        Insert("Recorrente", "M_ProfessorSumario", "FK_Turma", _turma, "FK_Disciplina", _mat, "FK_OfertaTurno", _t1, "FK_Professor", _maria,
               "FK_TempoLectivo", anoLectivo, "NumeroSumario", 5, "DataSumario", dia, "DescricaoSumario", "Funções")
        Insert("Recorrente", "M_ProfessorSumario", "FK_Turma", _turma, "FK_Disciplina", _mat, "FK_OfertaTurno", _t2, "FK_Professor", _joao,
               "FK_TempoLectivo", tempo2, "NumeroSumario", 3, "DataSumario", dia, "DescricaoSumario", "Limites")
        Falta(_anaMat, dia, 1, 1)
        ' Rui's absence is in period 1, but his T2 lesson is in period 2, so it must not be tied
        ' to that lesson.
        Falta(_ruiMat, dia, 1, 1)
    End Sub

    <Fact>
    Public Sub SummariesListTheLessonsWithTheAbsentStudents()
        Sumarios()

        Dim porDocente = _service.ImprimirSumariosDocente(_turma, New Date(2026, 2, 1), New Date(2026, 2, 28), 0, False)
        Dim porDisciplina = _service.ImprimirSumariosDisciplina(_turma, New Date(2026, 2, 1), New Date(2026, 2, 28), _mat, False)

        For Each dt In {porDocente, porDisciplina}
            Assert.Equal({"João Reis", "Maria Silva"}, Coluna(dt, "Docente"))
            Assert.Equal({"Matemática (T2)", "Matemática (T1)"}, Coluna(dt, "Disciplina"))
            Assert.Equal({"Limites", "Funções"}, Coluna(dt, "TextoSumario"))
            ' Only Maria's period-1 lesson lists an absent student, Ana's process number; João's
            ' lesson has none.
            Assert.Equal({"", "101"}, Coluna(dt, "FaltasAlunos"))
            Assert.Equal({"1(10) A", "1(10) A"}, Coluna(dt, "Turma"))
        Next
        ' The two reports name the period column differently: Tempo and NumTempo.
        Assert.Equal({"2", "1"}, Coluna(porDocente, "Tempo"))
        Assert.Equal({"2", "1"}, Coluna(porDisciplina, "NumTempo"))

        ' A lesson in a period with no number is still listed.
        Insert("Recorrente", "M_ProfessorSumario", "FK_Turma", _turma, "FK_Disciplina", _por, "FK_OfertaTurno", _tPor, "FK_Professor", _maria, "FK_TempoLectivo",
               Insert("Recorrente", "C_AnoLectivoTempoLectivo", "FK_AnoLectivo", 1), "NumeroSumario", 1, "DataSumario", New Date(2026, 2, 2), "DescricaoSumario", "Poesia")
        ' The lesson whose period row has no number is listed after the others.
        Assert.Equal({"Limites", "Funções", "Poesia"}, Coluna(_service.ImprimirSumariosDocente(_turma, New Date(2026, 2, 1), New Date(2026, 2, 28), 0, False), "TextoSumario"))
    End Sub

    <Fact>
    Public Sub FiltersByTeacherOrSubjectAndDateRange()
        Sumarios()
        Dim fev = {New Date(2026, 2, 1), New Date(2026, 2, 28)}

        Assert.Equal({"Maria Silva"}, Coluna(_service.ImprimirSumariosDocente(_turma, fev(0), fev(1), _maria, False), "Docente"))
        Assert.Empty(_service.ImprimirSumariosDisciplina(_turma, fev(0), fev(1), _por, False).Rows)
        ' The smallest period key is reused so the new Português summary falls in an existing
        ' period.
        Dim tempo = Rows("Recorrente", "SELECT MIN(PK_AnoLectivoTempoLectivo) FROM C_AnoLectivoTempoLectivo").Rows(0)(0)
        Insert("Recorrente", "M_ProfessorSumario", "FK_Turma", _turma, "FK_Disciplina", _por, "FK_OfertaTurno", _tPor, "FK_Professor", _maria,
               "FK_TempoLectivo", tempo, "NumeroSumario", 1, "DataSumario", New Date(2026, 2, 2), "DescricaoSumario", "Poesia")
        Assert.Equal({"Português"}, Coluna(_service.ImprimirSumariosDisciplina(_turma, fev(0), fev(1), _por, False), "Disciplina"))
        ' A one-day range on 13/2 returns both lessons, so both ends of the range are inclusive.
        Assert.Equal(2, _service.ImprimirSumariosDocente(_turma, New Date(2026, 2, 13), New Date(2026, 2, 13), 0, False).Rows.Count)
        ' Subject 0 applies no subject filter, and no lesson falls after 14/2.
        Assert.Empty(_service.ImprimirSumariosDisciplina(_turma, New Date(2026, 2, 14), fev(1), 0, False).Rows)
    End Sub

    <Fact>
    Public Sub BehaviourNotesByEnrolmentAndByTeacher()
        Insert("Recorrente", "M_MatriculaComportamentoAluno", "FK_Matricula", _mAna, "FK_Turma", _turma, "FK_Disciplina", _mat,
               "FK_Professor", _maria, "Data", New Date(2026, 2, 10), "Comportamento", "Conversa")

        ' The per-enrolment report shows the teacher's short name ("M. Silva") and the process
        ' number.
        Dim aluno = _service.ImprimirComportamentoAluno(_mAna, 0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"Ana Maria Sousa", "M. Silva", "Matemática", "Conversa", "101"},
                     {aluno("Aluno"), aluno("Docente"), aluno("Disciplina"), aluno("TextoComportamento"), CStr(aluno("NumProcesso"))})
        Assert.Equal(New Date(2026, 2, 10), aluno("Data"))

        ' Maria's notes are those about the students of her shifts, whoever wrote them; Eva is only in João's T2.
        Insert("Recorrente", "M_MatriculaComportamentoAluno", "FK_Matricula", _mRui, "FK_Professor", _joao, "Data", New Date(2026, 2, 11), "Comportamento", "Atraso")
        ' A note with teacher 0 has no author, but Ana is in Maria's shifts, so Maria's report
        ' still expects it.
        Insert("Recorrente", "M_MatriculaComportamentoAluno", "FK_Matricula", _mAna, "FK_Professor", 0, "Data", New Date(2026, 2, 12), "Comportamento", "Telemóvel")
        Dim mEva = Insert("Recorrente", "M_Matricula", "FK_Aluno", Insert("Ident", "I_IdentAluno", "Nome", "Eva", "NumeroProcesso", 103))
        Linha(mEva, _t2)
        Insert("Recorrente", "M_MatriculaComportamentoAluno", "FK_Matricula", mEva, "FK_Professor", _maria, "Data", New Date(2026, 2, 13), "Comportamento", "Sem material")

        ' Expected: Ana's two notes and Rui's note by João, since Rui shares Maria's Português
        ' shift. Eva's note, though written by Maria, is left out.
        Dim docente = _service.ImprimirComportamentoDocente(_maria, 2025, 0, 0)
        Assert.Equal({"Maria Silva|1(10) A|101|Conversa", "Maria Silva|1(10) A|101|Telemóvel", "Maria Silva|1(10) A|102|Atraso"},
                     docente.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("Docente"), r("Turma"), r("NumAluno"), r("TextoComportamento"))).OrderBy(Function(x) x))
        ' The school year filter leaves 2024 empty.
        Assert.Empty(_service.ImprimirComportamentoDocente(_maria, 2024, 0, 0).Rows)
    End Sub

    <Fact>
    Public Sub PhotoMapPutsSixStudentsARow()
        Insert("Imagens", "I_Imagem", "FK_Aluno", _ana, "Imagem", New Byte() {1, 2, 3})

        ' Six students fit in a row, so two students give a single row.
        Dim dt = _service.ImprimirMapa039(_turma, True, False)

        Dim row = Assert.Single(dt.Rows.Cast(Of DataRow))
        ' Unused slots have process number 0 and an empty name.
        Assert.Equal({"101", "102", "0", "0", "0", "0"}, Enumerable.Range(1, 6).Select(Function(i) CStr(row("NumAluno_" & i))))
        Assert.Equal(New Byte() {1, 2, 3}, row("Foto_1"))
        Assert.True(IsDBNull(row("Foto_2")))
        ' The photo names keep the first and last words of the full name, so "Ana Maria Sousa"
        ' becomes "Ana Sousa".
        Assert.Equal({"Ana Sousa", "Rui Costa", ""}, {row("NomeAluno_1"), row("NomeAluno_2"), row("NomeAluno_3")})
    End Sub

    <Fact>
    Public Sub TeachersStudentsOfASubjectAndShift()
        ' Shift 0 lists all of Maria's Matemática students, which is only Ana from T1.
        Dim maria = _service.ImprimirMapa065(_turma, _maria, _mat, 0, 1)
        Dim joao = _service.ImprimirMapa065(_turma, _joao, _mat, _t2, 1)

        Assert.Equal({"Ana Maria Sousa"}, Coluna(maria, "NomeAluno"))
        Assert.Equal({"1", "101", "1"}, {CStr(maria.Rows(0)("NumMatricula")), CStr(maria.Rows(0)("NumProcesso")), CStr(maria.Rows(0)("Turno"))})
        Assert.Equal({"Rui Costa"}, Coluna(joao, "NomeAluno"))
        Assert.Equal("2", CStr(joao.Rows(0)("Turno")))
        ' João does not teach T1, so asking for his T1 students returns nothing.
        Assert.Empty(_service.ImprimirMapa065(_turma, _joao, _mat, _t1, 1).Rows)
    End Sub

    <Fact>
    Public Sub ClassRelationShowsEachSubjectsSituation()
        ' Ana's Português line is closed as approved (6); her record's module for period 1 is excluded (7).
        Rows("Recorrente", "UPDATE M_LinhaMatricula SET FK_SituacaoMatricula = 6 WHERE PK_LinhaMatricula = " & _anaPor)
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", _ana)
        Dim disc = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", _por, "FK_GrupoOpcaoDisciplina", 0)
        For m = 1 To 3
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", disc, "FK_Modulo", m, "FK_Situacao", If(m = 1, 7, 0))
        Next
        Dim outra = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Inglês", "Sigla", "ING")
        Dim disciplinas = New List(Of DTODisciplinasDaTurma) From {
            New DTODisciplinasDaTurma(_ocMat, _mat, 0, "MAT", 0, 0, 0, _matrizMat, 1, "", 0),
            New DTODisciplinasDaTurma(_ocPor, _por, 0, "POR", 0, 0, 0, _matrizPor, 2, "", 0)}
        ' Positions 3 to 14 are filled with a subject that has no offer, and these expect "-", as
        ' Disc3 shows.
        For i = 3 To 14
            disciplinas.Add(New DTODisciplinasDaTurma(0, outra, 0, "", 0, 0, 0, 0, i, "", 0))
        Next

        Dim dt = _service.ImprimirRelacaodeTurma2(disciplinas, _turma, False, True, True, 1)

        Assert.Equal({"Ana Sousa", "Rui Costa"}, Coluna(dt, "Nome"))
        Assert.Equal({"20", "29"}, Coluna(dt, "Idade"))
        Assert.Equal({"M", "M"}, Coluna(dt, "Disc1"))
        Assert.Equal("-", dt.Rows(0)("Disc3"))
        ' Ana's Português column shows "Ex" from her excluded module, not "Ap" from her line
        ' status; Rui keeps "M".
        Assert.Equal({"Ex", "M"}, Coluna(dt, "Disc2"))
        Assert.Equal({"101", "102"}, Coluna(dt, "NumProcesso"))
        Assert.Equal({"Ana Maria Sousa", "Rui Costa"}, Coluna(dt, "NomeCompleto"))

        ' By process number when asked: Rui's now comes first.
        Rows("Ident", "UPDATE I_IdentAluno SET NumeroProcesso = 100 WHERE PK_IdentAluno = " & _rui)
        ' The first argument True sorts by process number, so Rui, now 100, comes before Ana.
        Assert.Equal({"100", "101"}, Coluna(_service.ImprimirRelacaodeTurma2(disciplinas, _turma, True, False, True, 1), "NumProcesso"))
    End Sub

    <Fact>
    Public Sub StudentsOfTheSchoolYearWithAgeAndClass()
        Dim dt = _service.DaListaAlunosAnoLectivoComTurma(2025, True)

        Assert.Equal({"101", "102"}, Coluna(dt, "Processo"))
        ' The age column's name ends in a space, and lookups must use it exactly.
        Assert.Equal({"20", "29"}, Coluna(dt, "Idade "))
        Assert.Equal({"10º", "10º"}, Coluna(dt, "Ano"))
        Assert.Equal({"A", "A"}, Coluna(dt, "Turma"))
        Assert.Empty(_service.DaListaAlunosAnoLectivoComTurma(2024, True).Rows)
    End Sub

    <Fact>
    Public Sub PickersListSubjectsModulesAndGradingDates()
        Dim turma = _service.DaListaDisciplinasEmUsoTurma(_turma)
        ' Nome defaults to the short code; passing True gives the full name, and results follow
        ' curriculum order.
        Assert.Equal({"MAT", "POR"}, turma.Select(Function(d) d.Nome))
        Assert.Equal({_ocMat, _ocPor}, turma.Select(Function(d) d.PK_OfertaCurricular))
        Assert.Equal({"Matemática", "Português"}, _service.DaListaDisciplinasEmUsoTurma(_turma, True).Select(Function(d) d.Nome))

        Dim curso = _service.DaListaDisciplinasEmUsoCurso(_turma).OrderBy(Function(d) d.IDDisciplina)
        ' Chave is the subject key and option group joined by "#"; IDMatriz is the curriculum row
        ' key.
        Assert.Equal({_mat & "#0", _por & "#0"}, curso.Select(Function(d) d.Chave))
        Assert.Equal({_matrizMat, _matrizPor}, curso.Select(Function(d) d.IDMatriz))

        ' No teacher or the class director: every subject; another teacher: the subjects of their shifts.
        Dim sofia = Insert("Ident", "D_Professor", "Nome", "Sofia")
        ' Sofia gets a second Português shift, so her picker lists only Português.
        Turno(_ocPor, 2, sofia)
        Assert.Equal({"Matemática", "Português"}, Coluna(_service.DaListaDisciplinasImp(_turma, 0), "NomeExtenso").OrderBy(Function(n) n))
        Assert.Equal(2, _service.DaListaDisciplinasImp(_turma, _joao).Rows.Count)
        Assert.Equal({"Português"}, Coluna(_service.DaListaDisciplinasImp(_turma, sofia), "NomeExtenso"))

        Insert("Recorrente", "C_DistribuicaoCurricular", "FK_MatrizCurricular", _matrizMat, "Ano", 10)
        Insert("Recorrente", "C_DistribuicaoCurricular", "FK_MatrizCurricular", _matrizMat, "Ano", 11)
        ' Two distribution rows for Matemática's curriculum give six module entries, "Mod. 1" to
        ' "Mod. 6".
        Assert.Equal({"Mod. 1", "Mod. 2", "Mod. 3", "Mod. 4", "Mod. 5", "Mod. 6"}, Coluna(_service.DaListaModulosDisciplina(_mat), "Mod"))

        Dim disc = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_Disciplina", _mat)
        ' The duplicate and out-of-order dates come back once each, in ascending order.
        For Each d In {New Date(2026, 3, 2), New Date(2026, 1, 20), New Date(2026, 3, 2)}
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", disc, "FK_Modulo", 2, "DataNota", d)
        Next
        Dim datas = _service.DaListaDatasComAvaliacoes(_mat, 2)
        Assert.Equal({New Date(2026, 1, 20), New Date(2026, 3, 2)}, datas.Rows.Cast(Of DataRow).Select(Function(r) CDate(r(0))))
    End Sub

    ' Qualification modules of a student in a subject: (module, grade or Nothing, situation).
    Private Shared Sub Modulos(aluno As Integer, disciplina As Integer, ParamArray modulos As Object())
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", aluno)
        Dim disc = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", disciplina, "FK_GrupoOpcaoDisciplina", 0)
        ' The arguments are read in triples of module, grade and situation, so their count must be
        ' a multiple of 3.
        For i = 0 To modulos.Length - 1 Step 3
            ' A Nothing grade is stored as DBNull.
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", disc, "FK_Modulo", modulos(i),
                   "Nota", If(modulos(i + 1), DBNull.Value), "FK_Situacao", modulos(i + 2))
        Next
    End Sub

    <Fact>
    Public Sub StudentsWithModulesPendingInASituation()
        ' Ana in Português, situation 3: module 3 graded 8 and ungraded module 1 are expected ("1,
        ' 3"), while module 2 graded 15 is not.
        Modulos(_ana, _por, 3, 8.0, 3, 1, Nothing, 3, 2, 15.0, 3)
        ' In Matemática, module 2 graded 0 is expected, while module 1 in situation 1 does not
        ' match.
        Modulos(_ana, _mat, 2, 0.0, 3, 1, 9.0, 1)
        ' Rui's only module is graded 12, and he is expected to be missing from the list.
        Modulos(_rui, _por, 1, 12.0, 3)

        Dim pagina = Assert.Single(_service.DaListaAlunosPorRegime(3, 14, 2025))

        Assert.Equal({"MAT", "POR"}, pagina.Cabecalhos)
        Dim row = Assert.Single(pagina.Tabela.Rows.Cast(Of DataRow))
        Assert.Equal({"101", "Ana Maria Sousa", "2", "1, 3"}, {row("NumInterno"), row("Nome"), row("Disc1"), row("Disc2")})
        ' Year 15 has no students, but one page still comes back with an empty table.
        Assert.Empty(_service.DaListaAlunosPorRegime(3, 15, 2025)(0).Tabela.Rows)
    End Sub

    <Fact>
    Public Sub PagesHoldAtMost23Subjects()
        For i = 1 To 24
            Dim disciplina = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "D" & i, "Sigla", "S" & i)
            Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", disciplina, "FK_GrupoOpcaoDisciplinar", 0)
            ' Rui's module number cycles 1 to 9; for subject 24, 24 Mod 9 + 1 = 7, which appears
            ' on the second page.
            Modulos(_rui, disciplina, i Mod 9 + 1, Nothing, 3)
        Next

        Dim paginas = _service.DaListaAlunosPorRegime(3, 14, 2025)

        ' 24 subjects give pages of 23 and 1 headers, in creation order, so the second page starts
        ' with S24.
        Assert.Equal({23, 1}, paginas.Select(Function(p) p.Cabecalhos.Count))
        Assert.Equal("S24", paginas(1).Cabecalhos(0))
        Assert.Equal({"102", "Rui Costa", "7", ""}, paginas(1).Tabela.Rows(0).ItemArray.Take(4).Select(Function(v) If(IsDBNull(v), "", CStr(v))))
    End Sub
End Class
