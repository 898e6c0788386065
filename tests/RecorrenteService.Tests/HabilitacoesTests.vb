' Rows shared by the qualification, enrolment-menu and grading tests. The module catalogue's keys equal the module
' numbers 1..9, as the services assume (a qualification module's Fk_Modulo is both).
Friend Class Catalogo
    Inherits DbTest

    ''' <summary>
    ''' Gives each module its key explicitly, so key n is also module number n and an `FK_Modulo` of
    ''' m in a record row points at module m. A test calls this once, since a second call would
    ''' insert the keys 1..9 again.
    ''' </summary>
    Shared Sub Modulos()
        For n = 1 To 9
            Insert("Recorrente", "C_ModuloCurricular", "PK_ModuloCurricular", n, "Numero", n, "Codigo", "M" & n, "Designacao", "Módulo " & n)
        Next
    End Sub

    ''' <summary>
    ''' Returns the new course key. Two courses may share `codigo`, as in the tests where an
    ''' official course and a non-official one both use code 7.
    ''' </summary>
    Shared Function Curso(nome As String, codigo As Integer, oficial As Boolean) As Integer
        Return Insert("Recorrente", "C_Curso", "Nome", nome, "CodigoInterno", codigo, "CursoOficial", oficial)
    End Function

    ' A subject in the course's curriculum, with one distribution per year given.
    Shared Function Disciplina(curso As Integer, nome As String, grupo As Integer, ordem As Integer, ParamArray anos As Integer()) As Integer
        ' The subject row holds only its name; its place in the course, option group, order and
        ' years all come from the curriculum row that `Matriz` adds next.
        Dim d = Insert("Recorrente", "C_Disciplina", "NomeExtenso", nome)
        Matriz(curso, d, grupo, ordem, anos)
        Return d
    End Function

    ''' <summary>
    ''' Adds a curriculum row for the subject in the course and returns its key. A `grupo` of 0 is
    ''' stored as `DBNull`, so "no option group" is a null rather than a group key 0; `Escolha`
    ''' matching in the tests depends on this.
    ''' </summary>
    Shared Function Matriz(curso As Integer, disciplina As Integer, grupo As Integer, ordem As Integer, ParamArray anos As Integer()) As Integer
        Dim m = Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", curso, "FK_Disciplina", disciplina, "FK_GrupoOpcaoDisciplinar", If(grupo = 0, DBNull.Value, CObj(grupo)), "FK_ComponenteFormacao", 2, "Ordem", ordem)
        ' Adds one distribution row per year in `anos`. The tests expect three modules per
        ' distribution, so years 14, 15 give modules 1..6, and no years give a subject with no
        ' modules.
        For Each a In anos
            Insert("Recorrente", "C_DistribuicaoCurricular", "FK_MatrizCurricular", m, "Ano", a)
        Next
        Return m
    End Function

    ' A record subject with modules 1..n graded notas.
    Shared Function DisciplinaHab(hab As Integer, disciplina As Integer, grupo As Integer, nome As String, ParamArray notas As Double()) As Integer
        ' Unlike `Matriz`, `grupo` is stored as given, even when it is 0. `notas(i)` goes to
        ' module i + 1, so the grades 12, 0, 15 give modules 1, 2 and 3 with those grades.
        Dim hd = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", disciplina, "FK_GrupoOpcaoDisciplina", grupo, "FK_Componente", 2, "NomeDisciplina", nome)
        For m = 1 To notas.Length
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", hd, "FK_Modulo", m, "Nota", notas(m - 1))
        Next
        Return hd
    End Function
End Class

Public Class HabilitacoesTests
    Inherits DbTest

    ''' <summary>
    ''' One service instance serves every call in a test. `_port`, `_mat` and `_ing` are subject
    ''' keys filled by `Informatica`, so a test must call it before reading them.
    ''' </summary>
    Private ReadOnly _srv As New HabilitacoesServiceNew()
    Private _port, _mat, _ing As Integer

    ' The official course Informática (code 7): Português (1 distribution), Matemática (option group 3, 2) and Inglês (3).
    Private Function Informatica() As Integer
        ' Português has one distribution (3 modules), Matemática two (6) and Inglês three (9).
        ' These counts give the 3, 6, 9 figures asserted below.
        Catalogo.Modulos()
        Dim curso = Catalogo.Curso("Informática", 7, True)
        _port = Catalogo.Disciplina(curso, "Português", 0, 1, 14)
        _mat = Catalogo.Disciplina(curso, "Matemática", 3, 2, 14, 15)
        _ing = Catalogo.Disciplina(curso, "Inglês", 0, 3, 14, 15, 16)
        Return curso
    End Function

    Private Shared Function Escolha(disciplina As Integer, grupo As Integer) As DTODisciplinasMatriculaNew
        ' Only the subject and option group vary between calls; the tests that use this filter
        ' curriculum rows by those two values.
        Return New DTODisciplinasMatriculaNew(disciplina, grupo, 0, 0, 6, #1/1/1900#, 0, "", 0, 2)
    End Function

    Private Shared Function Modulos(d As DTOHabilitacaoDisciplina) As Integer()
        ' The module numbers of a subject in list order, used to check which modules a subject
        ' holds.
        Return d.ListaModulos.Select(Function(m) m.FK_Modulo).ToArray()
    End Function

    Private Shared Function Contagem(h As DTOHabilitacaoDoAluno) As Integer()
        ' The module count of each subject of a record in list order; the Informática course
        ' yields {3, 6, 9}.
        Return h.ListaDisciplinasHabilitacao.Select(Function(d) d.ListaModulos.Count).ToArray()
    End Function

    <Fact>
    Public Sub RecordsOfAStudentOfficialCoursesAndSubjectsMissingFromARecord()
        ' Module 10 exists in the catalogue, yet the assertions below expect at most 9 modules for
        ' any subject, so modules come from the distribution count and not from the catalogue
        ' size.
        Dim curso = Informatica()
        ' A catalogue module beyond 9, which no subject of up to three distributions takes.
        Insert("Recorrente", "C_ModuloCurricular", "PK_ModuloCurricular", 10, "Numero", 10, "Codigo", "M10", "Designacao", "Módulo 10")
        ' A non-official course with the same code; `DaCurriculosParaHabilitacoes` is expected to
        ' list only the official "Informática".
        Catalogo.Curso("Informática (plano antigo)", 7, False)
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 5, "FK_Curso", curso, "NomeCurso", "Informática", "MediaCurso", 14.5)
        Dim hdPort = Catalogo.DisciplinaHab(hab, _port, 0, "Português", 12, 0, 15)
        ' A module whose catalogue entry is missing is left out.
        Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", hdPort, "FK_Modulo", 99)
        Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", 6, "FK_Curso", curso)

        Dim registo = Assert.Single(_srv.DaListaHabilitacoesDoAluno(5))
        Dim d = Assert.Single(registo.ListaDisciplinasHabilitacao)
        ' `ListaModulos(1)` is module 2. `CStr(14.5)` uses the current culture, so "14,5" expects
        ' a comma decimal separator.
        Assert.Equal({"Português", "1", "Módulo 2", "M2", "14,5"}, {d.NomeDisciplina, CStr(d.Ordem), d.ListaModulos(1).Designacao, d.ListaModulos(1).Codigo, CStr(registo.MediaCurso)})

        Dim lido = _srv.DaHabilitacaoDoAluno(hab)
        ' Module 99 has no catalogue row and is dropped, which leaves only the three grades given
        ' to `DisciplinaHab`.
        Assert.Equal({12, 0, 15}, lido.ListaDisciplinasHabilitacao(0).ListaModulos.Select(Function(m) m.Nota))
        Assert.Equal({"Informática"}, _srv.DaCurriculosParaHabilitacoes().Select(Function(c) c.Nome))

        ' The record holds only Português, so the course subjects missing from it are Matemática
        ' and Inglês, in curriculum order.
        Dim fora = _srv.DaDisciplinasDoCursoForaHab(lido)
        Assert.Equal({"Matemática", "Inglês"}, fora.Select(Function(x) x.NomeDisciplina))
        ' A key of 0 marks an unsaved subject. Matemática keeps its option group 3. The 6 and 9
        ' modules come from 2 and 3 distributions.
        Assert.Equal({3, 0, 6, 9}, {fora(0).FK_GrupoOpcaoDisciplinar, fora(0).PK_HabilitacoesRecorrenteDisciplina, fora(0).ListaModulos.Count, fora(1).ListaModulos.Count})
    End Sub

    <Fact>
    Public Sub RecordsAndSubjectsAreCreatedWithThreeModulesPerDistribution()
        Dim curso = Informatica()
        ' Projecto has a curriculum row but no distribution, so it is created with 0 modules, the
        ' last figure of {3, 6, 9, 0}.
        Catalogo.Disciplina(curso, "Projecto", 0, 4)
        _srv.CriaCurriculoNasHabilitacoes(curso, 5)
        Dim registo = Assert.Single(_srv.DaListaHabilitacoesDoAluno(5))
        Assert.Equal("Informática", registo.NomeCurso)
        Assert.Equal({3, 6, 9, 0}, Contagem(registo))

        ' Only curriculum rows whose subject and option group are both in the list.
        _srv.CriaCurriculoNasHabilitacoesComListaDisciplinas(curso, 6, New List(Of DTODisciplinasMatriculaNew) From {Escolha(_mat, 3), Escolha(_port, 3)})
        ' `Escolha(_port, 3)` matches nothing because Português's curriculum row has a null group.
        ' Only Matemática with group 3 is created, giving modules 1..6.
        Dim hab6 = Assert.Single(_srv.DaListaHabilitacoesDoAluno(6))
        Assert.Equal({1, 2, 3, 4, 5, 6}, Modulos(Assert.Single(hab6.ListaDisciplinasHabilitacao)))

        ' Subjects of another course: one outside its curriculum and one without distribution are skipped.
        Dim outro = Catalogo.Curso("Multimédia", 8, True)
        ' Física has two distributions in the other course, so it gets modules 1..6, and
        ' `ListaModulos(5)` is module 6.
        Dim fis = Catalogo.Disciplina(outro, "Física", 0, 1, 15, 16)
        ' Português joins the other course without any distribution and is expected to be skipped.
        ' Inglês is skipped because it is not in that course's curriculum, which leaves Física
        ' alone.
        Catalogo.Matriz(outro, _port, 0, 2)
        Dim nova = Assert.Single(_srv.AdicionaDisciplinasDeOutroCurso(registo.PK_HabilitacoesRecorrente, outro, New List(Of DTODisciplinasMatriculaNew) From {Escolha(fis, 0), Escolha(_port, 0), Escolha(_ing, 0)}))
        Assert.Equal({"Física", "Módulo 6"}, {nova.NomeDisciplina, nova.ListaModulos(5).Designacao})
        ' The added subject is read back last in the record, with the same six modules.
        Assert.Equal({1, 2, 3, 4, 5, 6}, Modulos(_srv.DaHabilitacaoDoAluno(registo.PK_HabilitacoesRecorrente).ListaDisciplinasHabilitacao.Last))

        ' Subjects added on the screen are saved with their modules and come back with their keys.
        Dim adicionadas = _srv.GuardaEDevolveDisciplinasAdicionadas(hab6, _srv.DaDisciplinasDoCursoForaHab(hab6), "secretaria")
        ' hab6 held only Matemática (6 modules), so Português, Inglês and Projecto follow it as 3,
        ' 9 and 0.
        Dim relido = _srv.DaHabilitacaoDoAluno(hab6.PK_HabilitacoesRecorrente)
        Assert.Equal({6, 3, 9, 0}, Contagem(relido))
        Assert.Equal(adicionadas.Select(Function(a) a.PK_HabilitacoesRecorrenteDisciplina), relido.ListaDisciplinasHabilitacao.Skip(1).Select(Function(a) a.PK_HabilitacoesRecorrenteDisciplina))
        ' `adicionadas(1)` is Inglês; its ninth module's key after saving equals the key read
        ' back, so returned module keys are filled too.
        Assert.Equal(adicionadas(1).ListaModulos(8).PK_HabilitacaoDisciplinaModulo, relido.ListaDisciplinasHabilitacao(2).ListaModulos(8).PK_HabilitacaoDisciplinaModulo)
    End Sub

    <Fact>
    Public Sub ModuleGradesFinalGradesAndRecordFieldsAreSaved()
        ' The test saves the modules, the subjects and then the record, each through its own call,
        ' and reads everything back at the end.
        _srv.CriaCurriculoNasHabilitacoes(Informatica(), 5)
        Dim hab = _srv.DaListaHabilitacoesDoAluno(5)(0)
        Dim d = hab.ListaDisciplinasHabilitacao(0)
        With d.ListaModulos(1)
            .Nota = 14 : .DataNota = #6/15/2026# : .NotaEquivalencia = True : .FK_Situacao = 7 : .AprovacaoAdm = True
        End With
        _srv.GuardaModulos(d.ListaModulos, "secretaria")
        d.ClassificacaoFinal = 15
        _srv.GuardaDisciplinas(hab.ListaDisciplinasHabilitacao, "secretaria")
        hab.MediaCurso = 15.4 : hab.TermoLivro = "3" : hab.TermoFolha = "27" : hab.AnoLectivoConclusao = "2025/2026"
        hab.DataCartaCurso = #7/20/2026# : hab.DataConclusao = #7/1/2026#
        _srv.GuardaHabilitacao(hab, "secretaria")

        Dim lido = _srv.DaHabilitacaoDoAluno(hab.PK_HabilitacoesRecorrente)
        Assert.Equal({15.4, 15}, {lido.MediaCurso, lido.ListaDisciplinasHabilitacao(0).ClassificacaoFinal})
        Assert.Equal({"3", "27", "2025/2026"}, {lido.TermoLivro, lido.TermoFolha, lido.AnoLectivoConclusao})
        Assert.Equal({#7/20/2026#, #7/1/2026#}, {lido.DataCartaCurso, lido.DataConclusao})
        Dim m = lido.ListaDisciplinasHabilitacao(0).ListaModulos(1)
        Assert.Equal({14, 7}, {m.Nota, m.FK_Situacao})
        Assert.True(m.NotaEquivalencia And m.AprovacaoAdm)
        ' Module 1 was never graded and reads back the same default date that `Escolha` passes.
        Assert.Equal({#6/15/2026#, #1/1/1900#}, {m.DataNota, lido.ListaDisciplinasHabilitacao(0).ListaModulos(0).DataNota})
        ' The query has no `WHERE` because this test creates only one record; `ModifiedBy` takes
        ' the user passed to `GuardaHabilitacao`.
        Assert.Equal("secretaria", Scalar("Recorrente", "SELECT ModifiedBy FROM M_HabilitacoesRecorrente"))
    End Sub

    <Fact>
    Public Sub ModuleSubjectAndRecordAreDeletedAndLogged()
        _srv.CriaCurriculoNasHabilitacoes(Informatica(), 5)
        Dim hab = _srv.DaListaHabilitacoesDoAluno(5)(0)
        Dim idHab = hab.PK_HabilitacoesRecorrente

        ' Deletes module 1 of Português and passes an IP address that the log description is
        ' expected to end with.
        _srv.ApagaModulo(hab.ListaDisciplinasHabilitacao(0).ListaModulos(0).PK_HabilitacaoDisciplinaModulo, "secretaria", "10.0.0.1")
        Assert.Equal({2, 3}, Modulos(_srv.DaHabilitacaoDoAluno(idHab).ListaDisciplinasHabilitacao(0)))

        ' `GetRange(1, 1)` is a list holding only Matemática, the second subject.
        _srv.RemoveDisciplinaHabilitacao(hab.ListaDisciplinasHabilitacao.GetRange(1, 1), "secretaria")
        Assert.Equal({"Português", "Inglês"}, _srv.DaHabilitacaoDoAluno(idHab).ListaDisciplinasHabilitacao.Select(Function(x) x.NomeDisciplina))
        Assert.Equal(12L, Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos"))

        ' Deleting the record removes its remaining subjects; the count of 0 below confirms it.
        _srv.ApagaCurriculo(idHab, "secretaria")
        Assert.Empty(_srv.DaListaHabilitacoesDoAluno(5))
        Assert.Equal(0L, Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinas"))
        ' The module deleted first stays, detached from its subject.
        Assert.Equal(1L, Scalar("Recorrente", "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas < 0"))

        ' Ordered by key, the log rows follow the call order: module, subject, then record.
        Dim logs = Rows("Recorrente", "SELECT Assuntos, Descricao, CreatedBy FROM M_Log ORDER BY PK_Log")
        Assert.Equal({"Modulo Apagado", "Disciplina Hab. Apagada"}, logs.Rows.Cast(Of DataRow).Take(2).Select(Function(r) CStr(r("Assuntos"))))
        Assert.EndsWith(", IP: 10.0.0.1", CStr(logs.Rows(0)("Descricao")))
        ' The description lists the removed subject's key, `_mat`, and the record key.
        Assert.Equal("Disciplinas apagadas: " & _mat & ", IDHab:" & idHab, logs.Rows(1)("Descricao"))
        Assert.StartsWith("Habilitação pk_aluno:5", CStr(logs.Rows(2)("Assuntos")))
        Assert.All(logs.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("secretaria", r("CreatedBy")))
    End Sub

    <Fact>
    Public Sub SecondaryEquivalencesReturnNothing()
        ' Expected to return `Nothing` both with no data and when the student has a secondary
        ' record with a grade row.
        Assert.Null(_srv.VerificaEquivalenciasDoProgramaDeAlunos(5))
        ' The inner `Insert` creates the secondary record for student 5, and the outer one adds a
        ' grade row under it.
        Insert("Ident", "I_HabilitacoesSecundarioNota", "FK_HabilitacoesSecundario", Insert("Ident", "I_HabilitacoesSecundario", "FK_Aluno", 5))
        Assert.Null(_srv.VerificaEquivalenciasDoProgramaDeAlunos(5))
    End Sub

    ' Class 10A takes Português (3 modules) and Matemática (option group 3, 6 modules) from the old course (code 7, not
    ' official); Informática is the official course with that code. Returns the class's shift offerings.
    Private _oficial As Integer
    ''' <summary>
    ''' Fills `_oficial`, which the import test compares against the course of the imported records.
    ''' </summary>
    Private Function Turma() As Integer()
        Catalogo.Modulos()
        _oficial = Catalogo.Curso("Informática", 7, True)
        Dim antigo = Catalogo.Curso("Informática (plano antigo)", 7, False)
        Dim t = Insert("Recorrente", "M_Turma", "Designacao", "10A", "AnoLectivo", 2025, "FK_Ano", 14)
        ' Each subject is created in the official course's curriculum and then added to the old
        ' course with the same group and years. The class's offerings use the old course's
        ' curriculum rows.
        Dim matrizes = {Catalogo.Matriz(antigo, Catalogo.Disciplina(_oficial, "Português", 0, 1, 14), 0, 1, 14),
                        Catalogo.Matriz(antigo, Catalogo.Disciplina(_oficial, "Matemática", 3, 2, 14, 15), 3, 2, 14, 15)}
        ' Each curriculum row gets one curricular offering for the class and one shift offering
        ' under it; the shift offering keys are returned in the same order.
        Return matrizes.Select(Function(m) Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", t, "FK_MatrizCurricular", m))).ToArray()
    End Function

    ' An enrolment of the student with one line per shift offering (final grades 14,5 and 12,5); returns the lines.
    Private Function Matricula(aluno As Integer, ofertas As Integer()) As Integer()
        Dim m = Insert("Recorrente", "M_Matricula", "FK_Aluno", aluno)
        ' The line at index i gets a final grade of 14.5 - 2i, so Português gets 14.5 and
        ' Matemática 12.5.
        Return ofertas.Select(Function(o, i) Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", m, "FK_OfertaTurno", o, "FK_SituacaoMatricula", 6, "ClassificacaoFinal", 14.5 - 2 * i)).ToArray()
    End Function

    ' A module grade of the old enrolment model.
    Private Sub NotaAntiga(linha As Integer, modulo As Integer, nota As Double, Optional equivalencia As Boolean = False)
        ' Each grade gets its own distribution-module row pointing at catalogue module `modulo`.
        ' `equivalencia` sets both the equivalence flag and the recovery-exam flag.
        Insert("Recorrente", "M_LinhaMatriculaModulo_tmp", "FK_LinhaMatricula", linha, "FK_DistribuicaoModulo", Insert("Recorrente", "M_DistribuicaoModulo_tmp", "FK_ModuloCurricular", modulo),
               "Nota", nota, "DataNota", #6/10/2024#, "NotaPorEquivalencia", equivalencia, "ProvaRecuperacao", equivalencia)
    End Sub

    Private Shared Function Habilitacao(linha As Integer) As Integer
        ' Links a `M_Habilitacao` row to the enrolment that owns the given line.
        Return Insert("Recorrente", "M_Habilitacao", "FK_Matricula", Scalar("Recorrente", "SELECT FK_Matricula FROM M_LinhaMatricula WHERE PK_LinhaMatricula = " & linha))
    End Function

    <Fact>
    Public Sub OldEnrolmentGradesAreImportedOnceIntoRecordsOfTheOfficialCourse()
        Dim ofertas = Turma()
        Dim linhas = Matricula(5, ofertas)
        Habilitacao(linhas(0))
        ' A second enrolment of the student in the course gives no second record.
        Habilitacao(Matricula(5, ofertas)(0))
        ' Português gets grades on modules 1 and 2, the second by equivalence, and Matemática gets
        ' a grade on module 4.
        NotaAntiga(linhas(0), 1, 12.5)
        NotaAntiga(linhas(0), 2, 16, True)
        NotaAntiga(linhas(1), 4, 10)
        ' A student with module grades but no Habilitacao row gets a record from the second pass.
        NotaAntiga(Matricula(6, ofertas)(1), 1, 11)
        ' An enrolment with a Habilitacao row and no lines is skipped.
        Insert("Recorrente", "M_Habilitacao", "FK_Matricula", Insert("Recorrente", "M_Matricula", "FK_Aluno", 8))

        Dim srv As New RecuperacaoHabilitacoesServiceNew()
        srv.CallStuff("secretaria")

        Dim hab = Assert.Single(_srv.DaListaHabilitacoesDoAluno(5))
        ' The record is filed under the official course (`_oficial`) although the grades come from
        ' the old course's curriculum rows.
        Assert.Equal({_oficial.ToString(), "Informática"}, {hab.FK_Curso.ToString(), hab.NomeCurso})
        Dim port = hab.ListaDisciplinasHabilitacao(0)
        Dim mat = hab.ListaDisciplinasHabilitacao(1)
        Assert.Equal({14.5, 12.5}, {port.ClassificacaoFinal, mat.ClassificacaoFinal})
        Assert.Equal({12.5, 16, 0}, port.ListaModulos.Select(Function(m) m.Nota))
        ' Graded modules take situation 6, the same value as the enrolment lines'
        ' `FK_SituacaoMatricula`. The ungraded module 3 is left at 0.
        Assert.Equal({6, 6, 0}, port.ListaModulos.Select(Function(m) m.FK_Situacao))
        Assert.True(port.ListaModulos(1).NotaEquivalencia And port.ListaModulos(1).ProvaRecuperacao)
        Assert.Equal(#6/10/2024#, port.ListaModulos(0).DataNota)
        ' Matemática has two distributions, so it holds six modules, with only module 4 graded.
        Assert.Equal({0, 0, 0, 10, 0, 0}, mat.ListaModulos.Select(Function(m) m.Nota))
        Dim hab6 = Assert.Single(_srv.DaListaHabilitacoesDoAluno(6))
        ' Student 6's grade was on the Matemática line (index 1), so it lands on module 1 of the
        ' second subject.
        Assert.Equal({_oficial, 11}, {hab6.FK_Curso, hab6.ListaDisciplinasHabilitacao(1).ListaModulos(0).Nota})

        ' Guarded by its log row: a second call imports nothing.
        Insert("Recorrente", "M_Habilitacao", "FK_Matricula", Insert("Recorrente", "M_Matricula", "FK_Aluno", 7))
        srv.CallStuff("secretaria")
        Assert.Empty(_srv.DaListaHabilitacoesDoAluno(7))
        Assert.Equal("Importação Hab. e Cursos", Scalar("Recorrente", "SELECT Assuntos FROM M_Log WHERE ProgressKey IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub TheTransferKeepsARecordWhenTheStudentHasOneInTheOfficialCourseOrThereIsNone()
        Dim cursos = {Catalogo.Curso("Informática (antigo)", 7, False), Catalogo.Curso("Informática", 7, True), Catalogo.Curso("Electrónica", 9, False)}
        ' Student 5 gets a record in the old course. Student 6 gets records in the official
        ' course, in Electrónica and in the old course, in that key order.
        For Each i In {0, 1, 2, 0}
            Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", If(i = 0, 5, 6), "FK_Curso", cursos(i))
        Next
        Call New TransferenciaDeCursosServiceNew().TransitaCursos()
        ' Expected: student 5's old-course record moves to the official course. Student 6's
        ' official and Electrónica records stay, and student 6's old-course record stays because
        ' that student already has an official record.
        Assert.Equal({1, 1, 2, 0}.Select(Function(i) cursos(i)), Rows("Recorrente", "SELECT FK_Curso FROM M_HabilitacoesRecorrente ORDER BY PK_HabilitacoesRecorrente").Rows.Cast(Of DataRow).Select(Function(x) CInt(x(0))))
    End Sub
End Class
