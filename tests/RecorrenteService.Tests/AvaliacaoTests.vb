''' <summary>
''' Tests AvaliacaoServiceNew's module grading for one class shift. Turma stores the course,
''' subject, class and shift ids in fields, so it must run before Aluno, which enrols a student in
''' that shift and gives him a record with six graded Matemática modules. Each test reads the
''' register for a module, edits grades, saves them and checks both the enrolment-module grades and
''' the record subject's final grade, which Final reads.
''' </summary>
Public Class AvaliacaoTests
    Inherits DbTest

    Private ReadOnly _srv As New AvaliacaoServiceNew()
    ''' <summary>
    ''' Filled by Turma and read by Aluno, so each test calls Turma first.
    ''' </summary>
    Private _curso, _disc, _turma, _turno As Integer

    ' Class 11A (Fk_Ano 15) taking Matemática (option group 3, two distributions: modules 1-3 in year 10, 4-6 in
    ' year 11) in shift _turno.
    Private Sub Turma(Optional anual As Boolean = False)
        _curso = Catalogo.Curso("Informática", 7, True)
        _disc = Catalogo.Disciplina(_curso, "Matemática", 3, 1, 14, 15)
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "11A", "AnoLectivo", 2025, "FK_Ano", 15, "Global", anual)
        ' Reads PK_MatrizCurricular with no filter, which gives Matemática's row only while it is
        ' the one curriculum row in the database.
        Dim matriz = Scalar("Recorrente", "SELECT PK_MatrizCurricular FROM C_MatrizCurricular")
        _turno = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", matriz))
    End Sub

    ' A student of the shift whose record has Matemática's modules 1-6 graded notas; returns the record subject.
    Private Function Aluno(nome As String, numero As Integer, notas As Double(), Optional situacao As Integer = 6) As Integer
        ' The process number is 100 plus the class number, so Rui, number 1, is expected as 101.
        Dim id = Insert("Ident", "I_IdentAluno", "Nome", nome, "NumeroProcesso", 100 + numero)
        Dim matricula = Insert("Recorrente", "M_Matricula", "FK_Aluno", id, "NumeroOrdemTurma", numero)
        ' The situation argument lets a student be kept out of the register, as Eva with situation
        ' 2 is.
        Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", matricula, "FK_OfertaTurno", _turno, "FK_SituacaoMatricula", situacao)
        Return Catalogo.DisciplinaHab(Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", id, "FK_Curso", _curso), _disc, 3, "Matemática", notas)
    End Function

    Private Shared Function Final(hd As Integer) As Object
        Return Scalar("Recorrente", "SELECT ClassificacaoFinal FROM M_HabilitacoesRecorrenteDisciplinas WHERE PK_HabilitacoesRecorrenteDisciplinas = " & hd)
    End Function

    <Fact>
    Public Sub ModulesOfAShiftAreGradedAndTheSubjectsFinalGradeFollows()
        Turma()
        ' A non-global class of year 15 is expected to grade only modules 4 to 6.
        Assert.Equal({4, 5, 6}, _srv.DaModulosAvaliarNaTurmaDisciplina(_turma, _turno))
        Dim rui = Aluno("Rui", 1, {12, 13, 14, 0, 15, 16})
        Dim ana = Aluno("Ana", 2, {10, 10, 10, 0, 0, 0})
        Aluno("Eva", 3, {0, 0, 0, 0, 0, 0}, situacao:=2)

        Dim registo = _srv.DaRegistoParaAvaliacao(_turno, 4)
        Assert.Equal({"Rui", "Ana"}, registo.Select(Function(r) r.Nome))
        Assert.Equal({101, 1}, {registo(0).NumeroProcesso, registo(0).NumeroOrdemTurma})
        ' Reading the register creates the enrolment-module rows.
        Assert.Equal(2L, Scalar("Recorrente", "SELECT COUNT(*) FROM M_LinhaMatriculaModulo WHERE FK_Modulo = 4"))

        registo(0).Nota = 13 : registo(0).DataNota = #2/10/2026#
        registo(1).Nota = 14
        _srv.GuardaAvaliacoes(registo, "prof")

        ' (12 + 13 + 14 + 13 + 15 + 16) / 6 = 13.8 gives 14; Ana still has ungraded modules.
        Assert.Equal(14.0, Final(rui))
        ' Ana's modules 5 and 6 are still 0, so her final grade is expected to stay null.
        Assert.Equal(DBNull.Value, Final(ana))
        Dim lido = _srv.DaRegistoParaAvaliacao(_turno, 4)
        Assert.Equal({13, 13, 14, 14}, {lido(0).Nota, lido(0).NotaLinhaMatriculaModulo, lido(1).Nota, lido(1).NotaLinhaMatriculaModulo})
        Assert.Equal(#2/10/2026#, lido(0).DataNota)
    End Sub

    <Fact>
    Public Sub AFailingOrLowerGradeOnlyReachesTheEnrolmentModule()
        Turma()
        Dim rui = Aluno("Rui", 1, {12, 12, 12, 15, 13, 12})
        Dim ana = Aluno("Ana", 2, {10, 10, 10, 11, 11, 11})
        Dim registo = _srv.DaRegistoParaAvaliacao(_turno, 4)
        ' Rui's 14 is below his record's 15 and Ana's 8 is a failing grade, so both are expected
        ' only on the enrolment module.
        registo(0).Nota = 14 : registo(0).Fk_Alinea = 3
        registo(1).Nota = 8
        _srv.GuardaAvaliacoes(registo, "prof")

        Dim lido = _srv.DaRegistoParaAvaliacao(_turno, 4)
        Assert.Equal({15, 14, 11, 8}, {lido(0).Nota, lido(0).NotaLinhaMatriculaModulo, lido(1).Nota, lido(1).NotaLinhaMatriculaModulo})
        Assert.Equal(3, lido(0).Fk_Alinea)
        ' (12 + 12 + 12 + 15 + 13 + 12) / 6 = 12.7 gives 13, and halves go up: 63 / 6 = 10.5 gives 11.
        Assert.Equal({13.0, 11.0}, {Final(rui), Final(ana)})
    End Sub

    <Fact>
    Public Sub AGlobalClassGradesTheModulesOfEveryYearAndAShiftWithoutCurriculumGivesNothing()
        Turma(anual:=True)
        ' A global class is expected to get modules 1 to 6 and then 4 to 6 again.
        Assert.Equal({1, 2, 3, 4, 5, 6, 4, 5, 6}, _srv.DaModulosAvaliarNaTurmaDisciplina(_turma, _turno))
        ' The shift's offer 999 has no curriculum row, and the register is expected to be Nothing.
        Assert.Null(_srv.DaRegistoParaAvaliacao(Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", 999), 4))
    End Sub
End Class
