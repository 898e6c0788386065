''' <summary>
''' Checks PautaR18Service.DaCenas, the class sheet of period 2 across subjects 5 and 6. Turma
''' creates the class, the school year's period dates and one shift offer per subject. Aluno returns
''' the student key and the enrolment key as a pair. Disciplina adds the enrolment line for one
''' subject with its line module grades and, unless hab is empty, a qualification record. Pauta
''' joins each row's non-null values, so whole rows can be compared as strings.
''' </summary>
Public Class PautaR18Tests
    Inherits DbTest

    Private _turma As Integer
    ''' <summary>
    ''' Maps each subject number to its shift-offer key; Turma fills it.
    ''' </summary>
    Private ReadOnly _ofertas As New Dictionary(Of Integer, Integer)

    ' A class of 2025 (Fk_Ano 14) offering subjects 5 and 6; periods 2 and 3 start on 5/1 and 6/4.
    Private Sub Turma()
        _turma = Insert("Recorrente", "M_Turma", "Designacao", "10A", "AnoLectivo", 2025, "FK_Ano", 14)
        Insert("Recorrente", "C_AnoLectivo", "Ano", 2025, "P2DataInicio", #1/5/2026#, "P3DataInicio", #4/6/2026#, "P3DataFim", #6/30/2026#)
        For Each d In {5, 6}
            Dim m = Insert("Recorrente", "C_MatrizCurricular", "FK_Disciplina", d, "FK_GrupoOpcaoDisciplinar", 0)
            _ofertas(d) = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", _turma, "FK_MatrizCurricular", m))
        Next
    End Sub

    ''' <summary>
    ''' Index 0 is the student key, used by the record; index 1 is the enrolment key, used by the
    ''' lines.
    ''' </summary>
    Private Function Aluno(nome As String, numero As Integer, processo As Integer) As Integer()
        Dim id = Insert("Ident", "I_IdentAluno", "Nome", nome, "NumeroProcesso", processo)
        Return {id, Insert("Recorrente", "M_Matricula", "FK_Aluno", id, "NumeroOrdemTurma", numero)}
    End Function

    ' The student's line in a subject, with the line's grades of modules 1..n and the record's (none: no record).
    Private Function Disciplina(aluno As Integer(), d As Integer, linha As Double(), hab As Double(), Optional situacao As Integer = 1,
                                Optional dataSituacao As Object = Nothing, Optional alinea As Integer = 0) As Integer
        ' A dataSituacao of Nothing is stored as NULL.
        Dim l = Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", aluno(1), "FK_OfertaTurno", _ofertas(d), "FK_SituacaoMatricula", situacao, "DataSituacao", If(dataSituacao, DBNull.Value))
        For m = 1 To linha.Length
            Insert("Recorrente", "M_LinhaMatriculaModulo", "FK_LinhaMatricula", l, "FK_Modulo", m, "Nota", linha(m - 1))
        Next
        ' An empty hab means no record at all, which is not the same as a record of zeros.
        If hab.Length > 0 Then
            Dim h = Insert("Recorrente", "M_HabilitacoesRecorrente", "FK_Aluno", aluno(0))
            Dim hd = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", h, "FK_Disciplina", d, "FK_GrupoOpcaoDisciplina", 0)
            For m = 1 To hab.Length
                Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinasModulos", "FK_HabilitacoesRecorrenteDisciplinas", hd, "FK_Modulo", m, "Nota", hab(m - 1), "FK_Alinea", If(hab(m - 1) = 0, alinea, 0))
            Next
        End If
        Return l
    End Function

    ' The sheet of period 2 (5/1 to 27/3) for subjects 5 and 6, its rows as "value|value|...".
    Private Function Pauta(nOrdem As Boolean, Optional negativas As Boolean = False) As String()
        Dim lDisc = {5, 6}.Select(Function(d) New DTODisciplinasDaTurma(0, d, 0, "D" & d, 0, 0, 0, 0, 0, "", 0)).ToList()
        Dim dt = New PautaR18Service().DaCenas(lDisc, _turma, 2, 2025, #1/5/2026#, #3/27/2026#, nOrdem, False, False, negativas)
        ' Values fill the columns by position: with two subjects the remark and process number follow CF2.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Where(Function(v) v IsNot DBNull.Value))).ToArray()
    End Function

    <Fact>
    Public Sub ClassSheetShowsAbsencesGradesRemarksAndLegend()
        Turma()
        Dim nc = Insert("Recorrente", "C_Alineas", "Sigla", "NC", "Descricao", "Não compareceu")
        Insert("Recorrente", "C_Alineas", "Sigla", "ZZ", "Descricao", "Não usada")
        Dim rui = Aluno("Rui", 2, 902)
        Dim l = Disciplina(rui, 5, {0, 0, 0}, {12, 14, 0})
        Falta(l, #2/3/2026#, 1, 1, 2)
        Falta(l, #3/27/2026#, 4, 1)
        Falta(l, #4/10/2026#, 1, 1, 2, 3)
        Disciplina(rui, 6, {0, 0, 0}, {11, 0, 0}, 3, #2/10/2026#)
        Disciplina(Aluno("Ana", 10, 901), 5, {0, 0, 0}, {10, 0, 0}, alinea:=nc)

        ' Each subject gives three values, the third being the grade. Rui's subject 5 shows module
        ' 2's 14, and his entry on 10/4 is after the period's end; his subject 6 transfer on 10/2
        ' shows TR and the remark. Ana, not enrolled in subject 6, shows -- there and an empty
        ' remark. Every row's legend lists only NC, leaving out the unused ZZ.
        Assert.Equal({"10|Ana|--|--|NC|--|--|--||901|NC - Não compareceu; ", "2|Rui|1|2|14|--|--|TR|Transferido  - 10/02/2026|902|NC - Não compareceu; "}, Pauta(False))
        ' Ordered by number, 2 comes before 10 numerically.
        Assert.Equal({"2|Rui", "10|Ana"}, Pauta(True).Select(Function(s) String.Join("|", s.Split("|"c).Take(2))))
    End Sub

    <Fact>
    Public Sub LineGradesOnlyWithNegativesAndLaterStatusesHaveNoRemark()
        Turma()
        ' Transfers dated 20/4, after the period's end, still show TR but carry no remark.
        Disciplina(Aluno("Rui", 1, 902), 5, {0, 0, 0}, {12, 14, 0}, 3, #4/20/2026#)
        ' Eva's line grade 8 shows only on the sheet with negatives. Zé has line grades but no
        ' record, so he is left off the plain sheet and listed with -- on the other.
        Disciplina(Aluno("Eva", 2, 903), 5, {0, 8, 0}, {0, 0, 0})
        Disciplina(Aluno("Zé", 3, 904), 5, {0, 8, 0}, {})
        ' Ivo's first line has no date; his later transfer is dated after the cutoff.
        Dim ivo = Aluno("Ivo", 4, 905)
        Disciplina(ivo, 5, {0, 0, 0}, {12, 14, 0})
        Disciplina(ivo, 6, {0, 0, 0}, {11, 0, 0}, 3, #4/20/2026#)

        Assert.Equal({"1|Rui|--|--|TR|--|--|--||902|", "2|Eva|--|--|--|--|--|--||903|", "4|Ivo|--|--|14|--|--|TR||905|"}, Pauta(True))
        Assert.Equal({"1|Rui|--|--|TR|--|--|--||902|", "2|Eva|--|--|8|--|--|--||903|", "3|Zé|--|--|--|--|--|--||904|", "4|Ivo|--|--|14|--|--|TR||905|"}, Pauta(True, negativas:=True))
    End Sub

    <Fact>
    Public Sub AClassWithNoEnrolmentsGivesAnEmptySheet()
        Turma()
        Assert.Empty(Pauta(True))
    End Sub
End Class
