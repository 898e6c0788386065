''' <summary>
''' Checks the two period sheets of ImpressoesServicesNew. DaListaAvaliacoesAlunos shows the grade
''' from each student's qualification record. DaListaAvaliacoesAlunosComNegativas shows the grade on
''' the enrolment line's module. Turma must run first, since it sets _turma, _oferta and _disc,
''' which Aluno and Pauta use; Aluno enrols each student on whatever _oferta holds at that moment.
''' Every call uses school year 2025 and the period from _inicio to _fim, and the tests compare
''' single columns of the returned DataTable.
''' </summary>
Public Class PautaPeriodoTests
    Inherits DbTest

    Private ReadOnly _service As New ImpressoesServicesNew()
    ''' <summary>
    ''' These are the period bounds for every sheet. In the tests below, an absence on _fim still
    ''' counts and one on 1/4 does not, and grades dated before _inicio leave the student out.
    ''' </summary>
    Private ReadOnly _inicio As New Date(2026, 1, 5)
    Private ReadOnly _fim As New Date(2026, 3, 27)
    ''' <summary>
    ''' These hold the class key and the shift-offer key that new enrolment lines point at. Turma
    ''' sets both, and a test can move _oferta to another class midway.
    ''' </summary>
    Private _turma, _oferta As Integer
    ''' <summary>
    ''' Subject 5 with option group 0; its IDMatriz is the matrix row created in Turma.
    ''' </summary>
    Private _disc As DTODisciplinaParaImpressao

    ' A class of the school year 2025 and year Fk_Ano with subject 5 (no option group) in its curriculum.
    Private Sub Turma(fkAno As Integer)
        ' Each row points at the one before: the curricular offer links the class and the matrix,
        ' the shift offer links the curricular offer, and enrolment lines link the shift offer.
        Dim matriz = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", 5, "FK_GrupoOpcaoDisciplinar", 0)
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "10A", "AnoLectivo", 2025, "FK_Ano", fkAno)
        Dim oferta = Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", matriz)
        _oferta = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", oferta)
        _disc = New DTODisciplinaParaImpressao("5#0", 5, 0, 1, matriz, "Matemática", 1)
    End Sub

    ' A student enrolled in the subject, with its qualification modules 1..n graded notas(i - 1); a module graded 0
    ' carries the alínea. Returns the enrolment line.
    Private Function Aluno(nome As String, numero As Integer, notas As Double(), Optional situacao As Integer = 6,
                           Optional dataSituacao As Date = Nothing, Optional alinea As Integer = 0,
                           Optional situacaoModulo As Integer = 0, Optional dataNota As Date = #1/1/1900#) As Integer
        ' The name is stored in Ident and the enrolment in Recorrente. The enrolment's
        ' NumeroOrdemTurma is the number that nOrdem orders by.
        Dim id = Insert("Ident", "I_IdentAluno", "Nome", nome)
        Dim matricula = Insert("Recorrente", "M_Matricula", "FK_Aluno", id, "NumeroOrdemTurma", numero)
        ' DataSituacao is stored as NULL when no date is given, because dataSituacao = Nothing
        ' compares with the default Date.
        Dim linha = Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", matricula, "FK_OfertaTurno", _oferta,
                           "FK_SituacaoMatricula", situacao, "DataSituacao", If(dataSituacao = Nothing, DBNull.Value, CObj(dataSituacao)))
        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", id)
        Dim disc = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", hab, "FK_Disciplina", 5, "FK_GrupoOpcaoDisciplina", 0)
        ' One record module is added per grade, numbered from 1. Only a grade of 0 carries the
        ' alínea, so {10, 0, 0} with NC marks modules 2 and 3.
        For m = 1 To notas.Length
            Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", disc, "FK_Modulo", m,
                   "Nota", notas(m - 1), "FK_Alinea", If(notas(m - 1) = 0, alinea, 0), "FK_Situacao", situacaoModulo, "DataNota", dataNota)
        Next
        Return linha
    End Function

    Private Function Pauta(comNegativas As Boolean, periodo As Integer, nOrdem As Boolean, ParamArray situacoes As Integer()) As DataTable
        ' With no situations given, only 6 is accepted, which is Aluno's default.
        Dim lSit = New List(Of Integer)(If(situacoes.Length = 0, {6}, situacoes))
        ' Both sheets take the same arguments; porTurma True keeps the sheet to _turma.
        If comNegativas Then Return _service.DaListaAvaliacoesAlunosComNegativas(_disc, _turma, True, periodo, 2025, _inicio, _fim, nOrdem, lSit)
        Return _service.DaListaAvaliacoesAlunos(_disc, _turma, True, periodo, 2025, _inicio, _fim, nOrdem, lSit)
    End Function

    <Fact>
    Public Sub PeriodSheetShowsGradeOrAlineaAbsencesAndLegend()
        Turma(14)
        Dim nc = Insert("Recorrente", "C_Alineas", "Sigla", "NC", "Descricao", "Não compareceu")
        ' With three modules, period 2 means module 2. Rui's 14.5 shows as "14,5", Ana's 0 shows
        ' the NC sigla, and the legend lists it as "sigla - description; ".
        Dim rui = Aluno("Rui", 1, {12, 14.5, 0})
        Aluno("Ana", 2, {10, 0, 0}, alinea:=nc)
        ' Rui's count of 3 comes from the entries on 3/2 and 27/3; the entry on 1/4 is after _fim.
        Falta(rui, New Date(2026, 2, 3), 1, 1, 2)
        Falta(rui, New Date(2026, 3, 27), 1, 1)
        Falta(rui, New Date(2026, 4, 1), 1, 1)

        Dim porNome = Pauta(False, 2, False)
        Assert.Equal({"Ana", "Rui"}, Coluna(porNome, "Nome"))
        Assert.Equal({"NC", "14,5"}, Coluna(porNome, "Classificacao"))
        Assert.Equal({"0", "3"}, Coluna(porNome, "Faltas"))
        Assert.Equal({"2", "2"}, Coluna(porNome, "Modulo"))
        Assert.Equal("NC - Não compareceu; ", porNome.Rows(0)("Legenda"))
        ' With nOrdem, the order follows NumeroOrdemTurma, so Rui (1) comes before Ana (2);
        ' without it, the order is by name.
        Assert.Equal({"Rui", "Ana"}, Coluna(Pauta(False, 2, True), "Nome"))

        ' Without porTurma every class of the year with the subject's matrix is listed.
        Dim outra = Insert("Recorrente", "M_Turma", "Designacao", "10B", "AnoLectivo", 2025, "FK_Ano", 14)
        ' Moving _oferta makes Eva's enrolment belong to 10B, a class of the same year and matrix.
        _oferta = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", outra, "FK_MatrizCurricular", _disc.IDMatriz))
        Aluno("Eva", 1, {9, 8, 7})
        Dim ano = _service.DaListaAvaliacoesAlunos(_disc, _turma, False, 2, 2025, _inicio, _fim, False, New List(Of Integer) From {6})
        Assert.Equal({"Ana", "Eva", "Rui"}, Coluna(ano, "Nome"))
    End Sub

    <Fact>
    Public Sub SheetWithNegativesShowsTheEnrolmentModuleGrade()
        Turma(14)
        Dim nc = Insert("Recorrente", "C_Alineas", "Sigla", "NC", "Descricao", "Não compareceu")
        ' Rui's record has 0 for module 2, but his enrolment line has 7, and the sheet with
        ' negatives shows the 7. Ana has no line modules and shows her record's NC.
        Dim rui = Aluno("Rui", 1, {12, 0, 0})
        Insert("Recorrente", "M_LinhaMatriculaModulo", "FK_LinhaMatricula", rui, "FK_Modulo", 1, "Nota", 12)
        Insert("Recorrente", "M_LinhaMatriculaModulo", "FK_LinhaMatricula", rui, "FK_Modulo", 2, "Nota", 7)
        Aluno("Ana", 2, {10, 0, 0}, alinea:=nc)
        ' An absence on _inicio itself counts.
        Falta(rui, New Date(2026, 1, 5), 1, 1, 2)

        Dim folha = Pauta(True, 2, True)
        Assert.Equal({"Rui", "Ana"}, Coluna(folha, "Nome"))
        Assert.Equal({"7", "NC"}, Coluna(folha, "Classificacao"))
        Assert.Equal({"2", "0"}, Coluna(folha, "Faltas"))
        Assert.Equal({"2", "2"}, Coluna(folha, "Modulo"))
        Assert.Equal("NC - Não compareceu; ", folha.Rows(1)("Legenda"))
    End Sub

    ' Module of the period: 3 modules → the period; 6 → year 14 gives 1-3, years 15 and 16 give 4-6; 9 → 1-3, 4-6, 7-9.
    <Theory>
    <InlineData(3, 16, 2, 2)>
    <InlineData(6, 14, 3, 3)>
    <InlineData(6, 16, 1, 4)>
    <InlineData(9, 15, 2, 5)>
    <InlineData(9, 16, 3, 9)>
    Public Sub ModuleOfThePeriodFollowsModuleCountYearAndPeriod(modulos As Integer, fkAno As Integer, periodo As Integer, esperado As Integer)
        Turma(fkAno)
        ' Record grades are 10 plus the module number, and line grades equal the module number, so
        ' each shown value names the module the sheet picked. For 6 modules, year 16 and period 1,
        ' module 4 gives "14" on one sheet and "4" on the other.
        Dim linha = Aluno("Rui", 1, Enumerable.Range(11, modulos).Select(Function(n) CDbl(n)).ToArray())
        For m = 1 To modulos
            Insert("Recorrente", "M_LinhaMatriculaModulo", "FK_LinhaMatricula", linha, "FK_Modulo", m, "Nota", m)
        Next

        Dim habilitacao = Pauta(False, periodo, True).Rows(0)
        Assert.Equal(esperado, CInt(habilitacao("Modulo")))
        Assert.Equal(CStr(10 + esperado), habilitacao("Classificacao"))
        Dim negativas = Pauta(True, periodo, True).Rows(0)
        Assert.Equal(esperado, CInt(negativas("Modulo")))
        Assert.Equal(CStr(esperado), negativas("Classificacao"))
    End Sub

    <Fact>
    Public Sub SituationCodesAndFilters()
        Turma(15)
        Aluno("Ana", 1, {11, 12, 13}, situacao:=3, dataSituacao:=New Date(2026, 3, 1))
        Aluno("Bia", 2, {11, 12, 13}, situacao:=3, dataSituacao:=New Date(2026, 4, 1))
        Aluno("Rui", 3, {11, 12, 13}, situacao:=7)
        Aluno("Zé", 4, {11, 12, 13}, dataNota:=New Date(2025, 12, 1))
        Aluno("Eva", 5, {11, 12, 13}, situacao:=9, situacaoModulo:=4)
        Aluno("Gil", 6, {11, 12, 13}, situacaoModulo:=5)

        ' Transferred before the end of the period shows TR, after it the grade; situations outside the list, grades
        ' dated before the period's start are left out; the module's situation 4 shows EF. A module situation
        ' replaces any line situation on the qualification sheet, only 8 and 9 on the sheet with negatives.
        Dim habilitacao = Pauta(False, 1, True, 3, 6, 9)
        ' Ana's transfer on 1/3 is inside the period. Bia's on 1/4 falls after it, so she shows
        ' module 1's 11. Rui's 7 is not in the list, Zé's grades are dated 1/12/2025, and Gil's
        ' module situation 5 replaces his 6.
        Assert.Equal({"Ana", "Bia", "Eva"}, Coluna(habilitacao, "Nome"))
        Assert.Equal({"TR", "11", "EF"}, Coluna(habilitacao, "Classificacao"))
        Dim negativas = Pauta(True, 1, True, 3, 6, 9)
        ' Gil reappears here because 5 is neither 8 nor 9. Students without line modules show 0.
        Assert.Equal({"Ana", "Bia", "Eva", "Gil"}, Coluna(negativas, "Nome"))
        Assert.Equal({"TR", "0", "EF", "0"}, Coluna(negativas, "Classificacao"))
    End Sub
End Class
