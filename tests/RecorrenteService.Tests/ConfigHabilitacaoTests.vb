''' <summary>
''' Checks that ConfigHabilitacaoService lists a course's curriculum subjects with their row, group
''' and component ids, and that it lists the subjects of one habilitation record.
''' </summary>
Public Class ConfigHabilitacaoTests
    Inherits DbTest

    <Fact>
    Public Sub SubjectsOfACourseCurriculumAndOfAHabilitation()
        Dim port = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Português")
        Dim mat = Insert("Recorrente", "C_Disciplina", "NomeExtenso", "Matemática")
        Dim linha = Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", 5, "FK_Disciplina", port, "FK_ComponenteFormacao", 2)
        Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", 5, "FK_Disciplina", mat, "FK_GrupoOpcaoDisciplinar", 3, "FK_ComponenteFormacao", 1)
        ' Subject 999 has no C_Disciplina row, and the name check expects only two subjects, so
        ' this row is left out.
        Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", 5, "FK_Disciplina", 999)
        ' This row belongs to course 6, so it must not appear in course 5's list.
        Insert("Recorrente", "C_MatrizCurricular", "FK_Curso", 6, "FK_Disciplina", mat)

        Dim service As New ConfigHabilitacaoService()
        Dim matriz = service.ListaDisciplinasParaHabs(5).OrderBy(Function(m) m.ID).ToList()
        Assert.Equal({"Português", "Matemática"}, matriz.Select(Function(m) m.Disciplina))
        Assert.Equal(linha, matriz(0).ID)
        ' No option group was inserted for Português, and it is expected to read as 0.
        Assert.Equal(0, matriz(0).IDGrupo)
        Assert.Equal(3, matriz(1).IDGrupo)
        Assert.Equal(1, matriz(1).IDComponente)

        Dim hab = Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", 8, "FK_Disciplina", mat, "FK_GrupoOpcaoDisciplina", 3, "FK_Componente", 1, "NomeDisciplina", "Matemática")
        ' This subject belongs to record 9, so LoadHabilitacao(8) must return just the Matemática
        ' one.
        Insert("Recorrente", "M_HabilitacoesRecorrenteDisciplinas", "FK_HabilitacoesRecorrente", 9, "FK_Disciplina", port, "NomeDisciplina", "Português")
        Dim disciplinas = service.LoadHabilitacao(8)
        Dim d = Assert.Single(disciplinas)
        Assert.Equal(hab, d.ID)
        Assert.Equal(mat, d.IDDisciplina)
        Assert.Equal("Matemática", d.Disciplina)
    End Sub
End Class
