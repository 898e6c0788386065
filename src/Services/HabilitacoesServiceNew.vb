' Reads and writes a student's recurring qualification records, which sit in three levels of rows.
' Each student and course has one HabilitacoesRecorrente row. Under it are
' HabilitacoesRecorrenteDisciplina rows, and under each of those are
' HabilitacoesRecorrenteDisciplinasModulo rows that point into the ModuloCurricular catalogue. The
' Cria and Adiciona methods build these rows from a course's MatrizCurricular, sizing the module
' set by how many DistribuicaoCurricular rows each matrix row has. The Da methods read rows back
' into DTOs joined in memory with the catalogue and matrix order, the Guarda methods write edited
' DTO fields back by primary key, and the Apaga and Remove methods take rows away. A parent row is
' saved before its children because each child copies the parent's generated key right after Save.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports System.Web
Imports InovarDal


Namespace Services
''' <summary>
''' Holds no fields, so each method depends only on its arguments and fresh database reads, and the
''' methods can be called in any order.
''' </summary>
Public Class HabilitacoesServiceNew

    ''' <summary>
    ''' Builds every qualification of one student, with its disciplines and modules. Rows come in
    ''' four batched reads: the qualifications, their disciplines (In on the qualification keys),
    ''' those disciplines' module rows (In on the discipline keys) and the whole module catalogue.
    ''' These are then matched in memory. The curriculum matrix is the exception: it is queried once
    ''' per qualification, by that qualification's course.
    ''' </summary>
    Function DaListaHabilitacoesDoAluno(idAluno As Integer) As List(Of RecorrenteService.DALDTOs.DTOHabilitacaoDoAluno)

        Dim hList = (New HabilitacoesRecorrenteCollection).Where(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno).Load
        ' The keys gathered by Distinct feed the In filter on the next query, so the discipline
        ' rows of all the student's qualifications arrive in one query.
        Dim distinctHabs = hList.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)
        Dim hDiscList = DB.Select.From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(distinctHabs).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).ToList()
        Dim distinctDisc = hDiscList.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        ' Module rows for every discipline found above, again fetched in a single In query.
        Dim hDMList = DB.Select.From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(distinctDisc).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).ToList
        ' Module rows carry only Fk_Modulo, so the full catalogue is loaded to supply each
        ' module's Designacao and Codigo.
        Dim listaModulos = (New ModuloCurricularCollection).Load.ToList

        Dim listaHabilitacoesDoAluno As New List(Of RecorrenteService.DALDTOs.DTOHabilitacaoDoAluno)

        For Each h In hList
            Dim lDisciplinas As List(Of DTOHabilitacaoDisciplina)

            ' One matrix query per qualification; it only supplies the display order of each
            ' discipline.
            Dim matrixThisHab = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, h.Fk_Curso).Load.ToList

            ' Picks this qualification's disciplines out of the batch by foreign key.
            Dim hdisciplinasThis = hDiscList.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = h.Pk_HabilitacoesRecorrente)

            lDisciplinas = New List(Of DTOHabilitacaoDisciplina)
            For Each hd In hdisciplinasThis
                Dim hDMThis = hDMList.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = hd.Pk_HabilitacoesRecorrenteDisciplinas)
                Dim lDMS As New List(Of DTOHabilitacaoDisciplinaModulo)

                For Each dm In hDMThis
                    ' A module row whose Fk_Modulo has no catalogue entry is dropped from the DTO,
                    ' so a discipline can show fewer modules than are stored.
                    Dim moduloCurr = listaModulos.Find(Function(x) x.Pk_ModuloCurricular = dm.Fk_Modulo)
                    If moduloCurr Is Nothing Then
                        Continue For
                    End If
                    lDMS.Add(New DTOHabilitacaoDisciplinaModulo(dm.Pk_HabilitacoesRecorrenteDisciplinasModulos, dm.Fk_HabilitacoesRecorrenteDisciplinas, dm.Fk_Modulo, dm.Nota, dm.DataNota, dm.ProvaRecuperacao, dm.NotaEquivalencia, moduloCurr.Designacao, moduloCurr.Codigo, dm.Fk_Situacao, dm.AprovacaoAdministrativa))
                Next
                ' Order falls back to 1000 when no matrix row of the course matches both the
                ' discipline and the option group.
                Dim autoOrder = 1000
                ' Both discipline and option group must be equal, and Find returns the first
                ' matching matrix row.
                Dim thisOrder = matrixThisHab.Find(Function(x) x.Fk_Disciplina = hd.Fk_Disciplina And x.Fk_GrupoOpcaoDisciplinar = hd.Fk_GrupoOpcaoDisciplina)
                If thisOrder IsNot Nothing Then
                    autoOrder = thisOrder.Ordem
                End If
                lDisciplinas.Add(New DTOHabilitacaoDisciplina(hd.Pk_HabilitacoesRecorrenteDisciplinas, hd.Fk_HabilitacoesRecorrente, hd.Fk_Disciplina, hd.Fk_GrupoOpcaoDisciplina, hd.NomeDisciplina, hd.ClassificacaoFinal, lDMS, hd.Fk_Componente, autoOrder))
            Next
            listaHabilitacoesDoAluno.Add(New DTOHabilitacaoDoAluno(h.Pk_HabilitacoesRecorrente, h.Fk_Curso, h.Fk_Aluno, h.MediaCurso, h.DataCartaCurso, h.MediaAcessoES, h.TermoLivro, h.TermoFolha, h.AnoLectivoConclusao, h.NomeCurso, lDisciplinas, h.Data))
        Next
        Return listaHabilitacoesDoAluno
    End Function

    ''' <summary>
    ''' Loads, at call time, the courses whose CursoOficial column equals 1.
    ''' </summary>
    Function DaCurriculosParaHabilitacoes() As CursoCollection
        Dim lCursos = (New CursoCollection()).Where(Curso.Columns.CursoOficial, 1).Load
        Return lCursos
    End Function

    ''' <summary>
    ''' Creates a new qualification for the student from the course's whole matrix: one discipline
    ''' row per matrix row, with module rows chosen by distribution count. Nothing checks for an
    ''' existing qualification of the same student and course, so calling this twice inserts two
    ''' full sets.
    ''' </summary>
    Sub CriaCurriculoNasHabilitacoes(idCurso As Integer, idAluno As Integer)
        ' Loads the course by key; its Pk_Curso filters the matrix and its Nome is stored on the
        ' qualification.
        Dim curso = New Curso(idCurso)

        Dim lMatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, curso.Pk_Curso).Load
        Dim lModuloCurricular = (New ModuloCurricularCollection).Load.ToList()

        Dim distinctMatriz = lMatrizCurricular.Distinct(MatrizCurricular.Columns.Pk_MatrizCurricular)
        ' Distributions for all matrix rows come from one query; they are counted per matrix row
        ' below to pick the module set.
        Dim lDistribuicoes = (DB.Select.From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(distinctMatriz)).ExecuteAsCollection(Of DistribuicaoCurricularCollection).ToList()

        'Procurar disciplinas
        Dim distinctDisciplinas = lMatrizCurricular.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        ' Discipline records are loaded only to copy NomeExtenso into each new discipline row.
        Dim lDisciplinas = (DB.Select.From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(distinctDisciplinas)).ExecuteAsCollection(Of DisciplinaCollection).ToList()

        'Criar habilitações
        Dim nHabilitacao As New HabilitacoesRecorrente()
        nHabilitacao.Fk_Aluno = idAluno
        nHabilitacao.Fk_Curso = idCurso
        nHabilitacao.NomeCurso = curso.Nome
        ' Saved first so that the generated Pk_HabilitacoesRecorrente exists before the discipline
        ' rows point at it.
        nHabilitacao.Save

        'criar disciplinas e modulos
        For Each mc In lMatrizCurricular
            ' The matrix's Fk_ComponenteFormacao is stored as the discipline's Fk_Componente, and
            ' the option group is carried over unchanged.
            Dim nDisciplinaHabilitacao As New HabilitacoesRecorrenteDisciplina() With {.Fk_Disciplina = mc.Fk_Disciplina, .Fk_GrupoOpcaoDisciplina = mc.Fk_GrupoOpcaoDisciplinar, .Fk_HabilitacoesRecorrente = nHabilitacao.Pk_HabilitacoesRecorrente, .Fk_Componente = mc.Fk_ComponenteFormacao}

            Dim disc = lDisciplinas.Find(Function(x) x.Pk_Disciplina = nDisciplinaHabilitacao.Fk_Disciplina)
            ' Each matrix row's Fk_Disciplina must exist in Disciplina, because NomeExtenso is
            ' read here without a Nothing check.
            nDisciplinaHabilitacao.NomeDisciplina = disc.NomeExtenso
            ' Saved before its modules so Pk_HabilitacoesRecorrenteDisciplinas is set for them.
            nDisciplinaHabilitacao.Save

            Dim distribuicoesDaDisc = lDistribuicoes.FindAll(Function(x) x.Fk_MatrizCurricular = mc.Pk_MatrizCurricular)
            ' Three modules per distribution: a count of 1 links catalogue modules with Numero 1
            ' to 3, 2 links 1 to 6, and 3 links 1 to 9. Any other count, including 0 or 4, matches
            ' no Case, so the discipline row stays saved with no modules.
            Select Case distribuicoesDaDisc.Count

                Case 1
                    ' The filter runs over the whole catalogue, so if several catalogue modules
                    ' share a Numero, each of them gets its own row.
                    For Each mod3 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod3.Pk_ModuloCurricular}
                        moduloHabilitacao.Save

                    Next
                Case 2
                    For Each mod3 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod3.Pk_ModuloCurricular}
                        moduloHabilitacao.Save

                    Next
                Case 3
                    For Each mod3 As ModuloCurricular In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod3.Pk_ModuloCurricular}
                        moduloHabilitacao.Save

                    Next
            End Select
        Next

    End Sub


    ''' <summary>
    ''' Works like CriaCurriculoNasHabilitacoes, but only matrix rows that appear in dMatricula
    ''' produce disciplines. The qualification row is still created when no entry matches, which
    ''' leaves it with no disciplines.
    ''' </summary>
    Sub CriaCurriculoNasHabilitacoesComListaDisciplinas(idCurso As Integer, idAluno As Integer, dMatricula As List(Of DTODisciplinasMatriculaNew))
        Dim curso = New Curso(idCurso)

        Dim lMatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, curso.Pk_Curso).Load
        Dim lModuloCurricular = (New ModuloCurricularCollection).Load.ToList()

        Dim distinctMatriz = lMatrizCurricular.Distinct(MatrizCurricular.Columns.Pk_MatrizCurricular)
        Dim lDistribuicoes = (DB.Select.From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(distinctMatriz)).ExecuteAsCollection(Of DistribuicaoCurricularCollection).ToList()

        'Procurar disciplinas
        Dim distinctDisciplinas = lMatrizCurricular.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        Dim lDisciplinas = (DB.Select.From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(distinctDisciplinas)).ExecuteAsCollection(Of DisciplinaCollection).ToList()

        'Criar habilitações
        Dim nHabilitacao As New HabilitacoesRecorrente()
        nHabilitacao.Fk_Aluno = idAluno
        nHabilitacao.Fk_Curso = idCurso
        nHabilitacao.NomeCurso = curso.Nome
        nHabilitacao.Save

        'criar disciplinas e modulos
        For Each mc In lMatrizCurricular
            ' A matrix row is kept only when some dMatricula entry has the same discipline and the
            ' same option group.
            Dim dDisciplina = dMatricula.Find(Function(x) x.PK_Disciplina = mc.Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = mc.Fk_GrupoOpcaoDisciplinar)
            If dDisciplina Is Nothing Then
                Continue For
            End If
            Dim nDisciplinaHabilitacao As New HabilitacoesRecorrenteDisciplina() With {.Fk_Disciplina = mc.Fk_Disciplina, .Fk_GrupoOpcaoDisciplina = mc.Fk_GrupoOpcaoDisciplinar, .Fk_HabilitacoesRecorrente = nHabilitacao.Pk_HabilitacoesRecorrente, .Fk_Componente = mc.Fk_ComponenteFormacao}

            Dim disc = lDisciplinas.Find(Function(x) x.Pk_Disciplina = nDisciplinaHabilitacao.Fk_Disciplina)
            nDisciplinaHabilitacao.NomeDisciplina = disc.NomeExtenso
            nDisciplinaHabilitacao.Save

            Dim distribuicoesDaDisc = lDistribuicoes.FindAll(Function(x) x.Fk_MatrizCurricular = mc.Pk_MatrizCurricular)
            ' Uses the same rule as CriaCurriculoNasHabilitacoes: counts 1, 2 and 3 give modules
            ' numbered 1–3, 1–6 and 1–9, and any other count gives none.
            Select Case distribuicoesDaDisc.Count

                Case 1
                    For Each mod3 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod3.Pk_ModuloCurricular}
                        moduloHabilitacao.Save
                    Next
                Case 2
                    For Each mod6 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod6.Pk_ModuloCurricular}
                        moduloHabilitacao.Save
                    Next
                Case 3
                    For Each mod9 As ModuloCurricular In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                        Dim moduloHabilitacao As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nDisciplinaHabilitacao.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = mod9.Pk_ModuloCurricular}
                        moduloHabilitacao.Save

                    Next
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Deletes a qualification and everything under it, after writing a log entry.
    ''' </summary>
    Sub ApagaCurriculo(idHabilitacao As Integer, user As String)
        ' The qualification's discipline keys are collected before any delete, because the module
        ' rows can only be reached through those keys.
        Dim distinctDisc = Lists.Distinct(Of HabilitacoesRecorrenteDisciplina)((New HabilitacoesRecorrenteDisciplinaCollection).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHabilitacao).Load, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        ' Loaded only to put the student's Fk_Aluno into the log text.
        Dim hab = New HabilitacoesRecorrente(idHabilitacao)
        Dim log As New Log()
        log.Assuntos = "Habilitação pk_aluno:" & hab.Fk_Aluno & "apagada."
        ' Left keeps at most the first 50 characters of user; for example, a 60-character name is
        ' cut to 50 and a shorter one is kept whole. The other saves below apply the same cut.
        log.Save(Left(user, 50))
        ' Deletes run from child to parent (module rows, then disciplines, then the
        ' qualification), so no row is left pointing at a parent that is already gone.
        DB.Delete.From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(distinctDisc).Execute
        ActiveRecord(Of HabilitacoesRecorrenteDisciplina).Delete(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHabilitacao)
        ActiveRecord(Of HabilitacoesRecorrente).Delete(idHabilitacao)
    End Sub

    ''' <summary>
    ''' Writes grade fields back to existing module rows by key, with one load and one save per DTO.
    ''' </summary>
    Sub GuardaModulos(lModulosParaGuardar As List(Of DTOHabilitacaoDisciplinaModulo), user As String)
        For Each m In lModulosParaGuardar
            ' Loading by key and setting only these fields leaves the other columns as stored,
            ' such as Fk_Modulo.
            Dim habModulo = New HabilitacoesRecorrenteDisciplinasModulo(m.PK_HabilitacaoDisciplinaModulo) With {.Nota = m.Nota, .DataNota = m.DataNota, .NotaEquivalencia = m.NotaEquivalencia, .ProvaRecuperacao = m.ProvaRecuperacao, .Fk_Situacao = m.FK_Situacao, .AprovacaoAdministrativa = m.AprovacaoAdm}
            habModulo.Save(Left(user, 50))
        Next
    End Sub

    ''' <summary>
    ''' Only ClassificacaoFinal is copied from each DTO; the DTO's other fields and modules are
    ''' ignored.
    ''' </summary>
    Sub GuardaDisciplinas(lDisciplinasParaGuardar As List(Of DTOHabilitacaoDisciplina), user As String)
        For Each d In lDisciplinasParaGuardar
            Dim habD = New HabilitacoesRecorrenteDisciplina(d.PK_HabilitacoesREcorrenteDisciplina) With {.ClassificacaoFinal = d.ClassificacaoFinal}
            habD.Save(Left(user, 50))
        Next
    End Sub

    ''' <summary>
    ''' Copies the editable header fields onto the stored qualification. The DTO's DataConclusao is
    ''' written to the Data column, while Fk_Curso, Fk_Aluno and NomeCurso are left as stored.
    ''' </summary>
    Sub GuardaHabilitacao(hab As DTOHabilitacaoDoAluno, user As String)
        Dim habHab = New HabilitacoesRecorrente(hab.PK_HabilitacoesRecorrente) With {.MediaCurso = hab.MediaCurso, .MediaAcessoES = hab.MediaAcessoES, .TermoLivro = hab.TermoLivro, .TermoFolha = hab.TermoFolha, .AnoLectivoConclusao = hab.AnoLectivoConclusao, .DataCartaCurso = hab.DataCartaCurso, .Data = hab.DataConclusao}
        habHab.Save(Left(user, 50))
    End Sub

    ''' <summary>
    ''' Removes the given discipline rows and their module rows after logging. The list must not be
    ''' empty, because First is read for the log and throws on an empty sequence.
    ''' </summary>
    Sub RemoveDisciplinaHabilitacao(rDisciplina As List(Of DTOHabilitacaoDisciplina), user As String)


        ' The description lists every item's discipline key through ToCsv, but it takes the
        ' qualification key from the first item only.
        Dim log As New Log() With {.Assuntos = "Disciplina Hab. Apagada", .Descricao = "Disciplinas apagadas: " & rDisciplina.Select(Function(x) x.FK_Disciplina).ToCsv() & ", IDHab:" & rDisciplina.First.FK_HabilitacoesRecorrente, .Data = Now}
        log.Save(Left(user, 50))
        For Each d In rDisciplina
            ' Each discipline row is removed by its key, then its module rows by their foreign key
            ' to it.
            ActiveRecord(Of HabilitacoesRecorrenteDisciplina).Delete(d.PK_HabilitacoesREcorrenteDisciplina)
            ActiveRecord(Of HabilitacoesRecorrenteDisciplinasModulo).Delete(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, d.PK_HabilitacoesREcorrenteDisciplina)
        Next
    End Sub

    ''' <summary>
    ''' Returns the course's matrix disciplines that the qualification does not yet have, as unsaved
    ''' DTOs: keys and grades are 0, dates are 1900-01-01, and modules are placeholders drawn from
    ''' the catalogue. Nothing is written to the database.
    ''' </summary>
    Function DaDisciplinasDoCursoForaHab(hab As DTOHabilitacaoDoAluno) As List(Of DTOHabilitacaoDisciplina)
        'lista de todas as disciplinas do curso
        Dim lMatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, hab.FK_Curso).Load
        Dim lModuloCurricular = (New ModuloCurricularCollection).Load.ToList()

        Dim distinctDisciplinas = lMatrizCurricular.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        Dim lDisciplinas = (DB.Select.From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(distinctDisciplinas)).ExecuteAsCollection(Of DisciplinaCollection).ToList()

        Dim lDisciplinasFora As New List(Of DTOHabilitacaoDisciplina)
        For Each mc In lMatrizCurricular

            ' A matrix row counts as already present when a DTO in the qualification has the same
            ' discipline and option group.
            Dim dHab = hab.ListaDisciplinasHabilitacao.Find(Function(x) x.FK_Disciplina = mc.Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = mc.Fk_GrupoOpcaoDisciplinar)
            If dHab IsNot Nothing Then
                Continue For
            End If

            ' Distributions are read with one query per missing matrix row here, not batched as in
            ' the Cria methods.
            Dim lDist = (New DistribuicaoCurricularCollection).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, mc.Pk_MatrizCurricular).Load()
            Dim dCount As Integer = lDist.Count
            Dim lModHab As New List(Of DTOHabilitacaoDisciplinaModulo)()
            ' Counts 1, 2 and 3 give placeholder modules numbered 1–3, 1–6 and 1–9; any other
            ' count leaves lModHab empty.
            Select Case dCount

                Case 1
                    For Each mod3 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3))
                        lModHab.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, mod3.Pk_ModuloCurricular, 0, New DateTime(1900, 1, 1), False, False, mod3.Designacao, mod3.Codigo, 0, False))
                    Next
                Case 2
                    For Each mod2 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6))
                        lModHab.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, mod2.Pk_ModuloCurricular, 0, New DateTime(1900, 1, 1), False, False, mod2.Designacao, mod2.Codigo, 0, False))
                    Next
                Case 3
                    For Each mod3 In lModuloCurricular.FindAll(Function(x) IsIn(x.Numero, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                        lModHab.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, mod3.Pk_ModuloCurricular, 0, New DateTime(1900, 1, 1), False, False, mod3.Designacao, mod3.Codigo, 0, False))
                    Next
            End Select

            ' The discipline must exist in the loaded list, because NomeExtenso is read without a
            ' Nothing check.
            Dim disc = lDisciplinas.Find(Function(x) x.Pk_Disciplina = mc.Fk_Disciplina)
            ' Order comes straight from the matrix row; the discipline and qualification keys are
            ' 0.
            lDisciplinasFora.Add(New DTOHabilitacaoDisciplina(0, 0, mc.Fk_Disciplina, mc.Fk_GrupoOpcaoDisciplinar, disc.NomeExtenso, 0, lModHab, mc.Fk_ComponenteFormacao, mc.Ordem))
        Next
        Return lDisciplinasFora
    End Function

    ''' <summary>
    ''' Saves each DTO discipline and its modules under hab, writes the resulting keys back into the
    ''' same DTO objects and returns the list that was passed in. A DTO key that matches a stored
    ''' row updates that row. A key with no stored row, such as 0, leaves the record new, so Save
    ''' inserts it and the generated key is copied back.
    ''' </summary>
    Function GuardaEDevolveDisciplinasAdicionadas(hab As DTOHabilitacaoDoAluno, lista As List(Of DTOHabilitacaoDisciplina), user As String) As List(Of DTOHabilitacaoDisciplina)
        'verificar se é preciso acrescentar disciplinas
        Dim distinctDisciplinas = Lists.Distinct(lista, "Fk_Disciplina")
        Dim lDisciplinas = (DB.Select.From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(distinctDisciplinas)).ExecuteAsCollection(Of DisciplinaCollection).ToList()

        For Each Dh In lista


            ' Each DTO's discipline must exist in Disciplina, because NomeExtenso is read from the
            ' found record without a check.
            Dim d = lDisciplinas.Find(Function(x) x.Pk_Disciplina = Dh.FK_Disciplina)
            'editar e criar disciplina
            Dim habD As New HabilitacoesRecorrenteDisciplina(Dh.PK_HabilitacoesREcorrenteDisciplina) With {.ClassificacaoFinal = Dh.ClassificacaoFinal, .Fk_Disciplina = Dh.FK_Disciplina, .NomeDisciplina = d.NomeExtenso, .Fk_GrupoOpcaoDisciplina = Dh.FK_GrupoOpcaoDisciplinar, .Fk_HabilitacoesRecorrente = hab.PK_HabilitacoesRecorrente, .Fk_Componente = Dh.FK_Componente}
            habD.Save(Left(user, 50))
            ' Writing the keys back lets the caller use the saved disciplines without reloading
            ' them.
            Dh.PK_HabilitacoesREcorrenteDisciplina = habD.Pk_HabilitacoesRecorrenteDisciplinas
            Dh.FK_HabilitacoesRecorrente = hab.PK_HabilitacoesRecorrente

            'editar e criar modulo com a disciplina
            For Each m In Dh.ListaModulos
                ' Only the discipline link and Fk_Modulo are set here; grade fields are not
                ' touched.
                Dim habMod = New HabilitacoesRecorrenteDisciplinasModulo(m.PK_HabilitacaoDisciplinaModulo) With {.Fk_HabilitacoesRecorrenteDisciplinas = habD.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = m.FK_Modulo}
                habMod.Save(Left(user, 50))
                m.PK_HabilitacaoDisciplinaModulo = habMod.Pk_HabilitacoesRecorrenteDisciplinasModulos
                m.FK_HabilitacoesDisciplinas = habD.Pk_HabilitacoesRecorrenteDisciplinas
            Next
        Next
        Return lista
    End Function


    ''' <summary>
    ''' Loads one qualification by key into a DTO, with its disciplines and modules joined in memory
    ''' in the same way as in DaListaHabilitacoesDoAluno.
    ''' </summary>
    Function DaHabilitacaoDoAluno(idHabil As Integer) As DTOHabilitacaoDoAluno
        Dim lHab = New HabilitacoesRecorrente(idHabil)
        Dim lMatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, lHab.Fk_Curso).Load.ToList
        Dim lDisciplinasList = DB.Select.From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).IsEqualTo(lHab.Pk_HabilitacoesRecorrente).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).ToList(Of HabilitacoesRecorrenteDisciplina)
        Dim distinctDisc = lDisciplinasList.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        ' All module rows of the qualification's disciplines come from one In query on the
        ' discipline keys.
        Dim lDMS = (DB.Select.From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(distinctDisc)).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).ToList()
        Dim lModulos = (New ModuloCurricularCollection).Load.ToList

        Dim lDisciplinas = lDisciplinasList.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = lHab.Pk_HabilitacoesRecorrente)

        Dim lDisciplinasAluno As New List(Of DTOHabilitacaoDisciplina)
        For Each d As HabilitacoesRecorrenteDisciplina In lDisciplinas

            Dim lModulosAlunoRec = lDMS.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = d.Pk_HabilitacoesRecorrenteDisciplinas)
            Dim lModulosDTO As New List(Of DTOHabilitacaoDisciplinaModulo)
            For Each modAluno In lModulosAlunoRec
                Dim modName As ModuloCurricular = lModulos.Find(Function(x) x.Pk_ModuloCurricular = modAluno.Fk_Modulo)
                ' As in DaListaHabilitacoesDoAluno, a module missing from the catalogue is left out.
                If modName Is Nothing Then
                    Continue For
                End If
                lModulosDTO.Add(New DTOHabilitacaoDisciplinaModulo(modAluno.Pk_HabilitacoesRecorrenteDisciplinasModulos, modAluno.Fk_HabilitacoesRecorrenteDisciplinas, modAluno.Fk_Modulo, modAluno.Nota, modAluno.DataNota, modAluno.ProvaRecuperacao, modAluno.NotaEquivalencia, modName.Designacao, modName.Codigo, modAluno.Fk_Situacao, modAluno.AprovacaoAdministrativa))

            Next

            Dim ndisc = lMatrizCurricular.Find(Function(x) x.Fk_Disciplina = d.Fk_Disciplina And x.Fk_GrupoOpcaoDisciplinar = d.Fk_GrupoOpcaoDisciplina)
            ' The fallback order here is 0, where DaListaHabilitacoesDoAluno uses 1000 for the
            ' same unmatched case.
            Dim order As Integer = 0
            If ndisc IsNot Nothing Then
                order = ndisc.Ordem
            End If

            lDisciplinasAluno.Add(New DTOHabilitacaoDisciplina(d.Pk_HabilitacoesRecorrenteDisciplinas, d.Fk_HabilitacoesRecorrente, d.Fk_Disciplina, d.Fk_GrupoOpcaoDisciplina, d.NomeDisciplina, d.ClassificacaoFinal, lModulosDTO, d.Fk_Componente, order))

        Next
        Return New DTOHabilitacaoDoAluno(lHab.Pk_HabilitacoesRecorrente, lHab.Fk_Curso, lHab.Fk_Aluno, lHab.MediaCurso, lHab.DataCartaCurso, lHab.MediaAcessoES, lHab.TermoLivro, lHab.TermoFolha, lHab.AnoLectivoConclusao, lHab.NomeCurso, lDisciplinasAluno, lHab.Data)
    End Function

    ''' <summary>
    ''' Detaches a module row instead of deleting it: its discipline key is negated, so 42 becomes
    ''' -42, and queries on the real discipline key no longer find the row. A second call on the
    ''' same id turns -42 back into 42.
    ''' </summary>
    Sub ApagaModulo(idModulo As Integer, utilizador As String, ip As String)
        Dim mod1 As New HabilitacoesRecorrenteDisciplinasModulo(idModulo)
        mod1.Fk_HabilitacoesRecorrenteDisciplinas = mod1.Fk_HabilitacoesRecorrenteDisciplinas * -1
        ' Saved before logging; the log text carries the row's key and the given ip.
        mod1.Save
        'Then log
        Dim log As New Log()
        log.Assuntos = "Modulo Apagado"
        log.Descricao = "ID Apagado: " & mod1.Pk_HabilitacoesRecorrenteDisciplinasModulos & ", IP: " & ip
        log.CreatedBy = utilizador
        log.Save(utilizador)

    End Sub

    Function VerificaEquivalenciasDoProgramaDeAlunos(idAluno As Integer)
        ' obtem a habilitação do Ensino Secundário do aluno em questao
        Dim habilitacoesSecundario As New InovarDal.DALIDENT.HabilitacoesSecundario(InovarDal.DALIDENT.HabilitacoesSecundario.Columns.Fk_Aluno, idAluno)

        ' When no row matches the student, the record stays new (IsNew), and the function returns
        ' Nothing.
        If habilitacoesSecundario.IsNew Then Return Nothing

        Dim listaNotas As List(Of InovarDal.DALIDENT.HabilitacoesSecundarioNota) = (New InovarDal.DALIDENT.HabilitacoesSecundarioNotaCollection()).Where(InovarDal.DALIDENT.HabilitacoesSecundarioNota.Columns.Fk_HabilitacoesSecundario, habilitacoesSecundario.Pk_HabilitacoesSecundario).Load.GetList()

    End Function

    ''' <summary>
    ''' Adds to a qualification disciplines taken from another course's matrix, saving each
    ''' discipline with generated module rows and returning DTOs for what was saved. An entry is
    ''' skipped when that course has no matrix row for it or when its matrix row has no
    ''' distributions.
    ''' </summary>
    Function AdicionaDisciplinasDeOutroCurso(idHabilitacao As Integer, idCurso As Integer, lDisciplinas As List(Of DTODisciplinasMatriculaNew)) As List(Of DTOHabilitacaoDisciplina)
        Dim lDtoDisciplinas As New List(Of DTOHabilitacaoDisciplina)

        Dim lMatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load.ToList

        Dim hab As New Habilitacao(idHabilitacao)
        For Each dMatricula In lDisciplinas
            Dim mThis = lMatrizCurricular.Find(Function(x) x.Fk_Disciplina = dMatricula.PK_Disciplina And x.Fk_GrupoOpcaoDisciplinar = dMatricula.FK_GrupoOpcaoDisciplinar)

            If mThis Is Nothing Then
                Continue For
            End If


            Dim lDistribuicoes = (New DistribuicaoCurricularCollection).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, mThis.Pk_MatrizCurricular).Load.ToList

            If lDistribuicoes.Count = 0 Then
                Continue For
            End If

            ' The name comes from loading Disciplina by key, one query per entry.
            Dim nHabDisciplina = New HabilitacoesRecorrenteDisciplina() With {.Fk_Componente = mThis.Fk_ComponenteFormacao, .Fk_Disciplina = dMatricula.PK_Disciplina, .Fk_GrupoOpcaoDisciplina = dMatricula.FK_GrupoOpcaoDisciplinar, .Fk_HabilitacoesRecorrente = idHabilitacao, .NomeDisciplina = New Disciplina(dMatricula.PK_Disciplina).NomeExtenso}
            nHabDisciplina.Save
            Dim lModulosDisc As New List(Of DTOHabilitacaoDisciplinaModulo)

            ' Three module rows per distribution, with no upper limit: 2 distributions give i = 1
            ' to 6, and 4 give 1 to 12. Fk_Modulo is set to the counter i, and each DTO gets
            ' "Módulo " & i as its name, i as its code and blank grades.
            For i As Integer = 1 To lDistribuicoes.Count * 3
                Dim nHabDisciplinasModulo As New HabilitacoesRecorrenteDisciplinasModulo() With {.Fk_HabilitacoesRecorrenteDisciplinas = nHabDisciplina.Pk_HabilitacoesRecorrenteDisciplinas, .Fk_Modulo = i}
                nHabDisciplinasModulo.Save

                lModulosDisc.Add(New DTOHabilitacaoDisciplinaModulo(nHabDisciplinasModulo.Pk_HabilitacoesRecorrenteDisciplinasModulos, nHabDisciplina.Pk_HabilitacoesRecorrenteDisciplinas, i, 0, New DateTime(1900, 1, 1), False, False, "Módulo " & i, i.ToString, 0, False))
            Next


            ' Order is the Ordem of the other course's matrix row, and the final classification
            ' starts at 0.
            lDtoDisciplinas.Add(New DTOHabilitacaoDisciplina(nHabDisciplina.Pk_HabilitacoesRecorrenteDisciplinas, idHabilitacao, dMatricula.PK_Disciplina, dMatricula.FK_GrupoOpcaoDisciplinar, nHabDisciplina.NomeDisciplina, 0, lModulosDisc, mThis.Fk_ComponenteFormacao, mThis.Ordem))

        Next
        Return lDtoDisciplinas
    End Function

End Class
End Namespace
