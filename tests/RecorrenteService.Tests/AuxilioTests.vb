''' <summary>
''' Exercises AuxilioService's class change, record creation and record merging against the test
''' databases. Each test seeds rows with the helpers, calls one service method, and compares the
''' resulting tables with expected pipe-joined strings. The helpers build on one another: Turno
''' needs a class from Turma, Matricula needs the shift ids Turno returns, and Registos flattens the
''' record, subject and module tables in a fixed order. That order lets the expected arrays be
''' compared position by position.
''' </summary>
Public Class AuxilioTests
    Inherits DbTest

    Private ReadOnly _srv As New AuxilioService()

    ''' <summary>
    ''' Returns the id Insert gives the new M_Turma row, so tests can use it as a foreign key and in
    ''' expected strings.
    ''' </summary>
    Private Shared Function Turma(nome As String, ano As Integer, fkAno As Integer) As Integer
        Return Insert("Recorrente", "M_Turma", "Designacao", nome, "AnoLectivo", ano, "FK_Ano", fkAno)
    End Function

    ' The class's shift of a matrix row (or of the course's matrix row of a subject), with its teacher (0 = none).
    Private Shared Function Turno(turma As Integer, matriz As Integer, Optional professor As Integer = 0, Optional curso As Integer = 0) As Integer
        ' With curso set, matriz is read as a subject id and replaced by that course's curriculum
        ' row for the subject, so callers pass a subject id, not a curriculum id, whenever curso
        ' is given.
        If curso <> 0 Then matriz = CInt(Scalar("Recorrente", "SELECT PK_MatrizCurricular FROM C_MatrizCurricular WHERE FK_Curso = " & curso & " AND FK_Disciplina = " & matriz))
        ' Each call inserts a new offer (class plus curriculum row) and a shift under it, so two
        ' calls for the same class and subject give two separate offers.
        Dim t = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", turma, "FK_MatrizCurricular", matriz))
        ' The teacher link is stored as active; FazMudanca compares these teachers across classes
        ' when it decides whether summaries move.
        If professor <> 0 Then Insert("Recorrente", "M_ProfessorTurno", "FK_OfertaTurno", t, "FK_Professor", professor, "Activo", True)
        Return t
    End Function

    ' An enrolment with one line per shift (situation 6, the given final grade).
    Private Shared Function Matricula(aluno As Integer, cf As Integer, ParamArray turnos As Integer()) As Integer
        Dim m = Insert("Recorrente", "M_Matricula", "FK_Aluno", aluno)
        For Each t In turnos
            ' Every line gets situation 6 and the same final grade cf; most tests pass 0 and later
            ' set grades with their own UPDATE.
            Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", m, "FK_OfertaTurno", t, "FK_SituacaoMatricula", 6, "ClassificacaoFinal", cf)
        Next
        Return m
    End Function

    ''' <summary>
    ''' Joins the named columns of each row with "|", e.g. ID 7 and Disciplina "Inglês" give
    ''' "7|Inglês"; DBNull.ToString gives an empty string, so a null column shows as nothing between
    ''' two bars, as in "||".
    ''' </summary>
    Private Shared Function Valores(dt As DataTable, ParamArray colunas As String()) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", colunas.Select(Function(c) r(c).ToString()))).ToArray()
    End Function

    Private Shared Function Registos() As String()
        ' Inner joins keep only records that have subjects with modules, so a record or subject
        ' with no modules gives no string; the output is ordered by record, subject and module.
        Return Valores(Rows("Recorrente", "SELECT h.FK_Aluno, h.FK_Curso, d.FK_Disciplina, d.ClassificacaoFinal, m.FK_Modulo, m.Nota, m.FK_Situacao FROM M_HabilitacoesRecorrente h " &
            "JOIN M_HabilitacoesRecorrenteDisciplinas d ON d.FK_HabilitacoesRecorrente = h.PK_HabilitacoesRecorrente JOIN M_HabilitacoesRecorrenteDisciplinasModulos m " &
            "ON m.FK_HabilitacoesRecorrenteDisciplinas = d.PK_HabilitacoesRecorrenteDisciplinas ORDER BY h.PK_HabilitacoesRecorrente, d.FK_Disciplina, m.FK_Modulo"), "FK_Aluno", "FK_Curso", "FK_Disciplina", "ClassificacaoFinal", "FK_Modulo", "Nota", "FK_Situacao")
    End Function

    <Fact>
    Public Sub PicksAndMovesEnrolmentsAndSummariesToAnotherClass()
        ' Both classes are of 2025, while class C, of 2024, is inserted only so that
        ' DaTurmaParaAuxilioMT(2025) can be shown to leave it out.
        Dim de = Turma("A", 2025, 14), para = Turma("B", 2025, 15)
        Turma("C", 2024, 16)
        Dim port = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Português"), "FK_GrupoOpcaoDisciplinar", 0)
        Dim ing = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Inglês"), "FK_GrupoOpcaoDisciplinar", 0)
        Dim fil = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Filosofia"), "FK_GrupoOpcaoDisciplinar", 0)
        ' Português has teacher 100 in both classes, while Inglês has 101 in A and 102 in B; this
        ' difference decides which summaries move at the summary check.
        Dim portDe = Turno(de, port, 100), ingDe = Turno(de, ing, 101), portPara = Turno(para, port, 100), ingPara = Turno(para, ing, 102)
        ' Filosofia has no teacher yet in class B.
        Dim filDe = Turno(de, fil, 103), filPara = Turno(para, fil)
        ' Ana takes all three subjects and Rui only two, and only Ana is moved, so Rui's lines
        ' must stay on class A's shifts.
        Dim mAna = Matricula(Insert("Ident", "I_IdentAluno", "Nome", "Ana"), 0, portDe, ingDe, filDe)
        Dim mRui = Matricula(Insert("Ident", "I_IdentAluno", "Nome", "Rui"), 0, portDe, ingDe)
        ' Every summary belongs to class A and is numbered within its shift, giving Português
        ' summaries 1 and 2 and Inglês summary 1.
        Dim sumario = Sub(t As Integer, p As Integer, n As Integer) Insert("Recorrente", "M_ProfessorSumario", "FK_Turma", de, "FK_OfertaTurno", t, "FK_Professor", p, "NumeroSumario", n)
        sumario(portDe, 100, 1) : sumario(portDe, 100, 2) : sumario(ingDe, 101, 1)

        ' Sorting on the text from the bar onwards makes the check independent of the service's
        ' row order; the ids expected are curriculum row ids, not subject ids.
        Assert.Equal({fil & "|Filosofia", ing & "|Inglês", port & "|Português"}, Valores(_srv.DaListaDisciplinasDaTurma(de), "ID", "Disciplina").OrderBy(Function(s) s.Substring(s.IndexOf("|"c))))
        ' FK_Ano 14 and 15 are expected to show as "10º A" and "11º B".
        Assert.Equal({de & "|10º A", para & "|11º B"}, Valores(_srv.DaTurmaParaAuxilioMT(2025), "Key", "Value"))
        Assert.Equal({mAna & "|Ana", mRui & "|Rui"}, Valores(_srv.DaListaAlunos(de), "IDMatricula", "Nome"))

        ' Only Português and Inglês are passed as subjects, yet the next check expects all three
        ' of Ana's lines on class B's shifts, Filosofia included.
        _srv.FazMudanca(New List(Of Integer) From {mAna}, de, para, New List(Of Integer) From {port, ing}, "admin")

        ' Ordered by enrolment and then line key, so Ana's three moved lines come before Rui's two
        ' untouched ones.
        Assert.Equal({portPara & "|" & mAna, ingPara & "|" & mAna, filPara & "|" & mAna, portDe & "|" & mRui, ingDe & "|" & mRui},
                     Valores(Rows("Recorrente", "SELECT * FROM M_LinhaMatricula ORDER BY FK_Matricula, PK_LinhaMatricula"), "FK_OfertaTurno", "FK_Matricula"))
        ' Português has the same teacher in both classes: its summaries move; Inglês's teacher has no shift in B: they stay.
        Assert.Equal({para & "|" & portPara & "|100|1", para & "|" & portPara & "|100|2", de & "|" & ingDe & "|101|1"},
                     Valores(Rows("Recorrente", "SELECT * FROM M_ProfessorSumario ORDER BY FK_Turma DESC, NumeroSumario"), "FK_Turma", "FK_OfertaTurno", "FK_Professor", "NumeroSumario"))
        ' Exactly one log row is expected, with the subject text built from both class ids and the
        ' user passed to FazMudanca.
        Assert.Equal({"Mudança de Turma de:" & de & " para " & para & "|admin"}, Valores(Rows("Recorrente", "SELECT * FROM M_Log"), "Assuntos", "CreatedBy"))
    End Sub

    <Fact>
    Public Sub CreatesRecordsForTheYearsStudentsWhoLackOne()
        Catalogo.Modulos()
        Dim curso = Catalogo.Curso("Informática", 7, True)
        Dim port = Catalogo.Disciplina(curso, "Português", 1, 1, 14)
        Dim mat = Catalogo.Disciplina(curso, "Matemática", 3, 2, 14, 15, 16)
        Dim t11 = Turma("11A", 2025, 15)
        ' Student 5 takes both subjects through shifts resolved from the course's curriculum rows,
        ' so the official course's curriculum applies.
        Dim m = Matricula(5, 0, Turno(t11, port, curso:=curso), Turno(t11, mat, curso:=curso))
        Matricula(6, 0, Turno(t11, port, curso:=curso))
        ' Student 6 already has a record for this course, and having no subjects it adds no string
        ' to Registos.
        Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 6, "FK_Curso", curso)
        ' A student of a course with no official course of its code gets no record.
        Dim electronica = Catalogo.Curso("Electrónica", 9, False)
        Matricula(7, 0, Turno(t11, Catalogo.Disciplina(electronica, "Física", 0, 3, 15), curso:=electronica))
        ' Sets final grade 14 only on the line whose offer has the lowest id; that offer is
        ' Português's, created first at the line above.
        DbBridge.Execute(Connection("Recorrente"), "UPDATE M_LinhaMatricula l JOIN M_OfertaTurno t ON t.PK_OfertaTurno = l.FK_OfertaTurno SET ClassificacaoFinal = 14 WHERE FK_Matricula = " & m & " AND FK_OfertaCurricular = (SELECT MIN(PK_OfertaCurricular) FROM M_OfertaCurricular)")
        ' Module 4 graded 12 on the enrolment's highest line id, Matemática's, which shows up as
        ' "mat||4|12|6".
        Insert("Recorrente", "M_LinhaMatriculaModulo", "FK_LinhaMatricula", Scalar("Recorrente", "SELECT MAX(PK_LinhaMatricula) FROM M_LinhaMatricula WHERE FK_Matricula = " & m), "FK_Modulo", 4, "Nota", 12)

        _srv.CriaHabilitacoesDisciplinas(2025, "admin")

        ' One record for the official course; the lines' final grade, situation and module grades reach the modules of year 15 (Português: 1-3).
        Dim r = Registos()
        ' Counts every record module, while the next check narrows to those ending in situation 6,
        ' the ones taken from the enrolment lines.
        Assert.Equal(12, r.Length)
        Assert.Equal({"5|" & curso & "|" & port & "|14|1||6", "5|" & curso & "|" & port & "|14|2||6", "5|" & curso & "|" & port & "|14|3||6", "5|" & curso & "|" & mat & "||4|12|6", "5|" & curso & "|" & mat & "||5||6", "5|" & curso & "|" & mat & "||6||6"},
                     r.Where(Function(s) s.EndsWith("|6")))
    End Sub

    <Fact>
    Public Sub AStudentWithARecordOfAnotherCourseGetsTheLinesInHisNewRecord()
        Catalogo.Modulos()
        Dim curso = Catalogo.Curso("Informática", 7, True)
        Dim antigo = Catalogo.Curso("Electrónica", 8, True)
        Dim port = Catalogo.Disciplina(curso, "Português", 1, 1, 14)
        ' Student 5 already holds a record of the old course with one Português module and no
        ' grade.
        Catalogo.DisciplinaHab(Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 5, "FK_Curso", antigo), port, 1, "Português", 0)
        Matricula(5, 15, Turno(Turma("10A", 2025, 14), port, curso:=curso))

        _srv.CriaHabilitacoesDisciplinas(2025, "admin")

        ' The old course's record is expected unchanged, and a new official-course record gets
        ' final 15 from the enrolment line and three modules in situation 6.
        Assert.Equal({"5|" & antigo & "|" & port & "||1|0|", "5|" & curso & "|" & port & "|15|1||6", "5|" & curso & "|" & port & "|15|2||6", "5|" & curso & "|" & port & "|15|3||6"}, Registos())
    End Sub

    <Fact>
    Public Sub MergesTheCourse3RecordsOfClasses38To40IntoTheirCourse20Records()
        ' Class 38 lies in the 38 to 40 range and class 41 does not, so only student 5's course-3
        ' record is merged; the class ids are passed straight to Turno.
        Matricula(5, 0, Turno(38, 1))
        Matricula(6, 0, Turno(41, 1))
        Dim principal = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 5, "FK_Curso", 20)
        ' The main Português subject has module grades 10 and 0, against 12, 8 and 15 in the
        ' duplicate.
        Catalogo.DisciplinaHab(principal, 1, 0, "Português", 10, 0)
        Dim duplicado = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 5, "FK_Curso", 3)
        Catalogo.DisciplinaHab(duplicado, 1, 0, "Português", 12, 8, 15)
        Catalogo.DisciplinaHab(duplicado, 2, 0, "Inglês", 0, 11)
        ' Filosofia's modules are both ungraded, so it and its modules are expected to go instead
        ' of being copied.
        Catalogo.DisciplinaHab(duplicado, 3, 0, "Filosofia", 0, 0)
        ' The duplicate's Português final grade of 13 is expected to carry into the main record.
        DbBridge.Execute(Connection("Recorrente"), "UPDATE M_HabilitacoesRecorrenteDisciplinas SET ClassificacaoFinal = 13 WHERE FK_HabilitacoesRecorrente = " & duplicado & " AND FK_Disciplina = 1")
        Catalogo.DisciplinaHab(Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 6, "FK_Curso", 3), 1, 0, "Português", 9)
        ' Student 6's course-3 and course-20 records stay apart, since class 41 is outside the
        ' range.
        Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 6, "FK_Curso", 20)

        _srv.Unificacao()

        ' Higher grades replace the main ones, a graded subject missing from the main record is copied, the rest goes,
        ' an ungraded subject's modules too.
        Assert.Equal({"5|20|1|13|1|12|0", "5|20|1|13|2|8|0", "5|20|2|0|1|0|0", "5|20|2|0|2|11|0", "6|3|1||1|9|"}, Registos())
        ' Three records remain once student 5's duplicate goes; the five modules are Português 12
        ' and 8, Inglês 0 and 11, and student 6's 9.
        Assert.Equal({3, 5}, {CInt(Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrente")), CInt(Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos"))})
    End Sub
End Class
