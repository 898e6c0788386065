''' <summary>
''' Checks CriaEE.Run, which gives the year's enrolments that lack a guardian a new guardian row
''' built from the father's, the mother's or the student's identity data, and links it to the
''' enrolment. Matricula creates a new class of the given year for every enrolment, and Encarregado
''' reads the guardian back through the enrolment's link. The expected Tipo values are 1, 2 and 9
''' for the father, the mother and the student.
''' </summary>
Public Class CriaEETests
    Inherits DbTest

    ''' <summary>An enrolment of the student in a class of the year, with one line per given shift count.</summary>
    Private Shared Function Matricula(aluno As Integer, ano As Integer, encarregado As Object, Optional linhas As Integer = 1) As Integer
        ' A separate class per call keeps each enrolment alone in its year.
        Dim turma = Insert("Recorrente", "M_Turma", "AnoLectivo", ano)
        Dim turno = Insert("Recorrente", "M_OfertaTurno", "FK_OfertaCurricular", Insert("Recorrente", "M_OfertaCurricular", "FK_Turma", turma))
        Dim m = Insert("Recorrente", "M_Matricula", "FK_Aluno", aluno, "EncarregadoEducacao", encarregado)
        ' Several lines share one shift, so a test can check that an enrolment with many lines
        ' still gets a single guardian.
        For i = 1 To linhas
            Insert("Recorrente", "M_LinhaMatricula", "FK_Matricula", m, "FK_OfertaTurno", turno)
        Next
        Return m
    End Function

    Private Shared Function Encarregado(matricula As Integer) As DataRow
        ' Rows(0) throws when the enrolment has no guardian link, which fails the test.
        Return Rows("Recorrente", "SELECT e.* FROM D_EncarregadoEducacao e JOIN M_Matricula m ON m.EncarregadoEducacao = e.PK_EncarregadoEducacao WHERE m.PK_Matricula = " & matricula).Rows(0)
    End Function

    Private Shared Function Valores(row As DataRow, ParamArray colunas As String()) As Object()
        Return colunas.Select(Function(c) row(c)).ToArray()
    End Function

    <Fact>
    Public Sub GuardianComesFromTheFatherTheMotherOrTheStudentAndIsLinkedToTheEnrolment()
        ' The parish, municipality and district rows share no key, only codes in which each is a
        ' prefix of the next, yet the guardian is expected to carry all three keys.
        Dim freguesia = Insert("Estatistica", "Freguesias_MISI", "CodFreg", "110608")
        Dim concelho = Insert("Estatistica", "Concelhos_MISI", "CodConc", "1106")
        Dim distrito = Insert("Estatistica", "Distritos_MISI", "CodDist", "11")
        Dim aluno = Insert("Ident", "I_IdentAluno", "Nome", "Rita Lopes", "Residencia", "Rua A, 1", "ID_Codigo_Postal", 1000, "ID_Freguesia_Residencia", freguesia,
                           "TELEFONE1", "210000000", "Telemovel", "910000000", "Email", "rita@x.pt", "NFiscal", 123456789, "ID_Nacionalidade", 724,
                           "PAI", "Rui Lopes", "NFiscalPAI", 111111111, "ID_Nacionalidade_Pai", 76, "ID_Naturalidade_Pai", 24, "ID_SituacaoEmp_Pai", 3, "Codigo_Socio_Pai", 41, "EMAIL_Pai", "rui@x.pt", "Telemovel_Pai", "920000000",
                           "MAE", "Ana Lopes", "NFiscalMAE", 222222222, "Codigo_Socio_Mae", 0, "EMAIL_Mae", "ana@x.pt", "Telemovel_Mae", "930000000")
        ' With one enrolment per year, each Run call touches only one of them.
        Dim mPai = Matricula(aluno, 2023, DBNull.Value)
        Dim mMae = Matricula(aluno, 2024, DBNull.Value)
        Dim mProprio = Matricula(aluno, 2025, DBNull.Value)

        Dim cria As New CriaEE()
        cria.Run(2023, CriaEE.TipoEE.pai)
        cria.Run(2024, CriaEE.TipoEE.mae)
        cria.Run(2025, CriaEE.TipoEE.proprio)

        Dim colunas = {"Tipo", "Nome", "Residencia", "FK_CodigoPostal", "Telemovel", "Email", "NIF", "FK_Nacionalidade", "FK_Naturalidade", "FK_Freguesia", "FK_Profissao", "FK_SituacaoEmprego"}
        Dim pai = Encarregado(mPai)
        ' The father's mobile, email, tax number, origin ids, employment situation and
        ' Codigo_Socio_Pai (41 to FK_Profissao) are expected, with the student's address and
        ' parish.
        Assert.Equal(New Object() {1, "Rui Lopes", "Rua A, 1", 1000, "920000000", "rui@x.pt", 111111111, 76, 24, freguesia, 41, 3}, Valores(pai, colunas))
        Assert.Equal(New Object() {distrito, concelho, 13}, Valores(pai, "FK_Distrito", "FK_Concelho", "FK_FormacaoProfissional"))
        ' Fields the mother lacks are expected as the fixed values 620, 620, 9998 and 8, and
        ' Codigo_Socio_Mae 0 does not pass through as 0.
        Assert.Equal(New Object() {2, "Ana Lopes", "930000000", "ana@x.pt", 222222222, 620, 620, 9998, 8}, Valores(Encarregado(mMae), "Tipo", "Nome", "Telemovel", "Email", "NIF", "FK_Nacionalidade", "FK_Naturalidade", "FK_Profissao", "FK_SituacaoEmprego"))
        Dim proprio = Encarregado(mProprio)
        ' The student's own data is used, with no place of birth and the fixed values 9999 and 5
        ' for FK_Profissao and FK_SituacaoEmprego.
        Assert.Equal(New Object() {9, "Rita Lopes", "Rua A, 1", 1000, "910000000", "rita@x.pt", 123456789, 724, DBNull.Value, freguesia, 9999, 5}, Valores(proprio, colunas))
        Assert.Equal("210000000", proprio("Telefone"))
        ' Three runs give three guardian rows, one per enrolment.
        Assert.Equal(3L, Scalar("Recorrente", "SELECT COUNT(*) FROM D_EncarregadoEducacao"))
    End Sub

    <Fact>
    Public Sub OnlyTheYearsEnrolmentsWithoutGuardianGetOneEach()
        ' The apostrophe in the mother's name is expected back as a space, and parish 999 has no
        ' municipality or district row.
        Dim aluno = Insert("Ident", "I_IdentAluno", "Nome", "Zé", "MAE", "Maria D'Ávila", "ID_Freguesia_Residencia", 999)
        ' A guardian value of 0 counts as no guardian, and the two lines must still give only one
        ' guardian row.
        Dim semEE = Matricula(aluno, 2025, 0, linhas:=2)
        Dim comEE = Matricula(aluno, 2025, 55)
        ' This enrolment's year is not 2025, so Run must leave its null guardian as it is.
        Dim outroAno = Matricula(aluno, 2024, DBNull.Value)

        Call New CriaEE().Run(2025, CriaEE.TipoEE.mae)

        Dim ee = Encarregado(semEE)
        ' With no matching municipality or district row, both keys are expected as 0.
        Assert.Equal(New Object() {"Maria D Ávila", 999, 0, 0}, Valores(ee, "Nome", "FK_Freguesia", "FK_Concelho", "FK_Distrito"))
        Assert.Equal(1L, Scalar("Recorrente", "SELECT COUNT(*) FROM D_EncarregadoEducacao"))
        Assert.Equal(55, Scalar("Recorrente", "SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = " & comEE))
        Assert.Equal(DBNull.Value, Scalar("Recorrente", "SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = " & outroAno))
    End Sub
End Class
