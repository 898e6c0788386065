' Reads a student's recurring-record data from the database with SubSonic queries and turns it
' into menu DTOs that carry per-module grades, and it writes module situations back. The
' constructor caches one course's curriculum rows in a DataTable, and
' VerificaDisciplinaOferecidaNoAno filters that table in memory. DaRegistosDaMatriculaHabilitacao
' builds entries from the record of the course that shares the class's internal code and has a
' nonzero CursoOficial flag. DaRegistosDaMatriculaHabilitacao2 merges that record with the
' student's records for other courses, and GeraListaDisciplinas builds the rows for it.
' GuardaSituacaoHabilitacoes works on its own: it saves situation ids for three module rows chosen
' by a level value.
Imports InovarRecorrenteDAL
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections
Imports SubSonic.Extensions
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports System.Web.ApplicationServices
Namespace Services
''' <summary>
''' Only the constructor and VerificaDisciplinaOferecidaNoAno use the cached table; the other
''' methods query the database on each call and ignore it.
''' </summary>
Public Class CursoRecorrenteService

    ''' <summary>
    ''' One row per pairing of a matrix row with a distribution row for the constructor's course,
    ''' with course name and internal code repeated on each row.
    ''' </summary>
    Dim tabelaCurso As DataTable

    Sub New(ByVal idCurso As Integer)
        ' Both joins are inner joins. A matrix row with no distribution row is dropped, and an
        ' unknown idCurso gives an empty table, which makes every later check return False.
        tabelaCurso = DB.Select(Curso.Columns.Pk_Curso, _
            Curso.Columns.Nome, _
            Curso.Columns.CodigoInterno, _
            MatrizCurricular.Columns.Pk_MatrizCurricular, _
            MatrizCurricular.Columns.Fk_Disciplina, _
            MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
            DistribuicaoCurricular.Columns.Pk_DistribuicaoCurricular, _
            DistribuicaoCurricular.Columns.Ano) _
        .From(Curso.Schema) _
        .InnerJoin(MatrizCurricular.Fk_CursoColumn, Curso.Pk_CursoColumn) _
        .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
        .Where(Curso.Columns.Pk_Curso).IsEqualTo(idCurso).ExecuteDataSet.Tables(0)

        Extensions.Data.DataTables.UnNullify(tabelaCurso)

    End Sub

    ''' <summary>
    ''' Returns True when any cached row matches the discipline, the option group and the year at
    ''' once. For example, discipline 5, group 0 and year 10 become a filter of the form "discipline
    ''' = 5 AND group = 0 AND year = 10".
    ''' </summary>
    Function VerificaDisciplinaOferecidaNoAno(ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal idComp As Integer, ByVal ano As Integer) As Boolean

        ' The expression is built by concatenating integers, so every comparison is numeric.
        ' DataTable.Select scans only the rows loaded by the constructor and never queries the
        ' database.
        Dim dtRows() As DataRow = tabelaCurso.Select(MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & idGrupo & " AND " & DistribuicaoCurricular.Columns.Ano & " = " & ano)
        Return dtRows.Length > 0

    End Function

    ''' <summary>
    ''' Builds one menu entry per discipline in the student's record for the official course of the
    ''' class. The list is empty when the class has no offer or official course, or the student has
    ''' no record for that course.
    ''' </summary>
    Function DaRegistosDaMatriculaHabilitacao(ByVal matricula As DTOMatriculaNew) As List(Of DTOMenuMatriculaNew)
        ' Each early Return below hands back this list while it is still empty.
        Dim lMenus As New List(Of DTOMenuMatriculaNew)

        Dim idTurma As Integer = matricula.FK_Turma

        ' Follows the class's curricular offers through their matrix rows to the courses and keeps
        ' each distinct internal code once.
        Dim dtCurso As DataTable = DB.Select("DISTINCT " & Curso.Columns.CodigoInterno) _
            .From(OfertaCurricular.Schema) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
            .Where(OfertaCurricular.Fk_TurmaColumn).IsEqualTo(idTurma).ExecuteDataSet.Tables(0)
        ' A class with no curricular offers yields no entries.
        If dtCurso.Rows.Count = 0 Then Return lMenus

        ' Only the first code is used. If the offers reach courses with different codes, the rest
        ' are ignored, and the cell value is converted to Integer implicitly.
        Dim codigoInterno As Integer = dtCurso.Rows(0)(0)


        ' Among courses sharing that code, ExecuteSingle takes one whose CursoOficial is nonzero.
        ' The result is Nothing when none qualifies.
        Dim cursoObj As Curso = DB.Select().From(Curso.Schema).Where(Curso.Columns.CodigoInterno).IsEqualTo(codigoInterno) _
            .And(Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of Curso)()
        If cursoObj Is Nothing Then Return lMenus

        ' One record per student and course is expected here, and ExecuteSingle returns the first
        ' match.
        Dim hab As HabilitacoesRecorrente = DB.Select().From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
         .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(cursoObj.Pk_Curso).ExecuteSingle(Of HabilitacoesRecorrente)()

        If hab Is Nothing Then Return lMenus

        ' Loads every discipline row of the record. Each row later produces exactly one menu
        ' entry.
        Dim lDiscAno As List(Of HabilitacoesRecorrenteDisciplina) = New HabilitacoesRecorrenteDisciplinaCollection().Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, hab.Pk_HabilitacoesRecorrente).Load.GetList
        ' The distinct discipline-row keys feed the IN query below. That single query fetches the
        ' modules of all disciplines, which the loop then splits with FindAll.
        Dim dslist As IEnumerable(Of Integer) = Lists.Distinct(Of HabilitacoesRecorrenteDisciplina, Integer)(lDiscAno, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)

        Dim lDiscAnoModulos As List(Of HabilitacoesRecorrenteDisciplinasModulo) = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(dslist).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList

        ' All situation rows are loaded once, so the loop can turn a situation id into its
        ' abbreviation without further queries.
        Dim lSitMat As List(Of SituacaoMatricula) = New SituacaoMatriculaCollection().Load.GetList

        For Each hd As HabilitacoesRecorrenteDisciplina In lDiscAno

            Dim idDisciplina As Integer = hd.Fk_Disciplina
            Dim idGrupo As Integer = hd.Fk_GrupoOpcaoDisciplina
            Dim idDiscHab As Integer = hd.Pk_HabilitacoesRecorrenteDisciplinas
            Dim idComp As Integer = hd.Fk_Componente

            ' Matches the current enrolment by discipline and option group, and takes the first
            ' matching line when several share them.
            Dim ldcm As DTODisciplinasMatriculaNew = matricula.ListaDisciplinasMatricula.Find(Function(x) x.PK_Disciplina = idDisciplina And x.FK_GrupoOpcaoDisciplinar = idGrupo)

            Dim temNota As Boolean = True
            Dim numOfertaTurno As Integer = 0
            Dim FK_LinhaMatricula As Integer = 0

            ' A discipline in the record but absent from the enrolment gets temNota False, and its
            ' enrolment line and turn number both stay 0.
            If ldcm Is Nothing Then
                temNota = False
            Else
                FK_LinhaMatricula = ldcm.FK_LinhaMatricula
                ' The turn number shown in the menu comes from the OfertaTurno built from the
                ' enrolment line's turn id.
                Dim ofTurno As New OfertaTurno(ldcm.FK_OfertaTurno)
                numOfertaTurno = ofTurno.Numero
            End If

            ' Slot placement below goes by position in this list, so it follows the order in which
            ' the module query returned the rows.
            Dim lMods As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lDiscAnoModulos.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idDiscHab)
            ' The template has zero ids, grade 0, date 1/1/1900 and empty text. Each slot gets its
            ' own Clone, so the slots are distinct objects.
            Dim sxEmpty As New DTOMenuMatriculaModuloNew(0, 0, 0, #1/1/1900#, 0, "")

            Dim mod10_1 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod10_2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod10_3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_1 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone

            ' ultimoIndice is the last index. With no modules it is -1, so the loop does not run and every
            ' slot stays empty.
            Dim ultimoIndice As Integer = lMods.Count - 1
            For i As Integer = 0 To ultimoIndice
                Dim nota As Double = lMods(i).Nota
                ' The display text starts from UtilService.IfZeroReturnVal applied to the grade,
                ' with an empty string as the alternative value.
                Dim nota2 As String = New UtilService().IfZeroReturnVal(nota, "")
                ' Only a zero grade with a nonzero situation is shown as the situation's
                ' abbreviation. A situation id missing from lSitMat makes Find return Nothing, and
                ' reading Abreviatura then throws NullReferenceException.
                If lMods(i).Nota = 0 Then
                    ' The lambda below captures j, a variable declared inside the loop body,
                    ' rather than the For loop variable itself.
                    Dim j As Integer = i
                    Dim intSit As Integer = lMods(j).Fk_Situacao
                    If intSit <> 0 Then
                        nota2 = lSitMat.Find(Function(y) y.Pk_SituacaoMatricula = lMods(j).Fk_Situacao).Abreviatura
                    End If
                End If

                ' m carries the module row key, module id, grade, grade date, situation id and the
                ' display text worked out above.
                Dim m As New DTOMenuMatriculaModuloNew(lMods(i).Pk_HabilitacoesRecorrenteDisciplinasModulos, lMods(i).Fk_Modulo, lMods(i).Nota, lMods(i).DataNota, lMods(i).Fk_Situacao, nota2)

                ' Modules are placed into slots by how many the discipline has (ultimoIndice is count minus
                ' one). Three modules go to modads..modads3, six go to mod10_x then mod11_x, and
                ' nine fill all slots in that order. For example, with six modules the fourth (i =
                ' 3) becomes mod11_1. Any other count leaves every slot empty.
                Select Case True
                    Case ultimoIndice = 2 And i = 0
                        modads = m
                    Case ultimoIndice = 2 And i = 1
                        modads2 = m
                    Case ultimoIndice = 2 And i = 2
                        modads3 = m

                    Case ultimoIndice = 5 And i = 0
                        mod10_1 = m
                    Case ultimoIndice = 5 And i = 1
                        mod10_2 = m
                    Case ultimoIndice = 5 And i = 2
                        mod10_3 = m
                    Case ultimoIndice = 5 And i = 3
                        mod11_1 = m
                    Case ultimoIndice = 5 And i = 4
                        mod11_2 = m
                    Case ultimoIndice = 5 And i = 5
                        mod11_3 = m

                    Case ultimoIndice = 8 And i = 0
                        mod10_1 = m
                    Case ultimoIndice = 8 And i = 1
                        mod10_2 = m
                    Case ultimoIndice = 8 And i = 2
                        mod10_3 = m
                    Case ultimoIndice = 8 And i = 3
                        mod11_1 = m
                    Case ultimoIndice = 8 And i = 4
                        mod11_2 = m
                    Case ultimoIndice = 8 And i = 5
                        mod11_3 = m
                    Case ultimoIndice = 8 And i = 6
                        modads = m
                    Case ultimoIndice = 8 And i = 7
                        modads2 = m
                    Case ultimoIndice = 8 And i = 8
                        modads3 = m
                End Select
            Next

            ' An entry is added even when the discipline has no modules, in which case all nine
            ' slots hold empty clones. Slots are passed in the order mod10 x3, mod11 x3, modads
            ' x3.
            lMenus.Add(New DTOMenuMatriculaNew(FK_LinhaMatricula, matricula.PK_Matricula, hd.Fk_Disciplina, hd.Fk_GrupoOpcaoDisciplina, hd.Fk_Componente, hd.NomeDisciplina, numOfertaTurno, temNota, hd.ClassificacaoFinal, mod10_1, mod10_2, mod10_3, mod11_1, mod11_2, mod11_3, modads, modads2, modads3))

        Next

        Return lMenus
    End Function

    ''' <summary>
    ''' Takes the module situations the user edited in one menu entry and writes the situation ids
    ''' back to the module rows.
    ''' </summary>
    Sub GuardaSituacaoHabilitacoes(ByVal hab As DTOMenuMatriculaNew, ByVal idAno As Integer)
        ' All chosen rows go into one collection, which a single BatchSave call persists at the
        ' end.
        Dim lMods As New HabilitacoesRecorrenteDisciplinasModuloCollection
        Dim hdmT1 As HabilitacoesRecorrenteDisciplinasModulo
        Dim hdmT2 As HabilitacoesRecorrenteDisciplinasModulo
        Dim hdmT3 As HabilitacoesRecorrenteDisciplinasModulo

        Dim modT1 As Integer = 0
        Dim modT2 As Integer = 0
        Dim modT3 As Integer = 0

        Dim sitT1 As Integer = 0
        Dim sitT2 As Integer = 0
        Dim sitT3 As Integer = 0

        ' idAno picks which three module slots are saved: 14 takes Modulo10_x, 15 takes Modulo11_x
        ' and 16 takes Modulo12_x. Any other value leaves every id at zero, and a slot with id zero
        ' (no module) is not saved.
        Select Case idAno
            Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                modT1 = hab.Modulo10_1.Pk_HabModulo
                modT2 = hab.Modulo10_2.Pk_HabModulo
                modT3 = hab.Modulo10_3.Pk_HabModulo

                sitT1 = hab.Modulo10_1.Fk_Situacao
                sitT2 = hab.Modulo10_2.Fk_Situacao
                sitT3 = hab.Modulo10_3.Fk_Situacao
            Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                modT1 = hab.Modulo11_1.Pk_HabModulo
                modT2 = hab.Modulo11_2.Pk_HabModulo
                modT3 = hab.Modulo11_3.Pk_HabModulo

                sitT1 = hab.Modulo11_1.Fk_Situacao
                sitT2 = hab.Modulo11_2.Fk_Situacao
                sitT3 = hab.Modulo11_3.Fk_Situacao
            Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                modT1 = hab.Modulo12_1.Pk_HabModulo
                modT2 = hab.Modulo12_2.Pk_HabModulo
                modT3 = hab.Modulo12_3.Pk_HabModulo

                sitT1 = hab.Modulo12_1.Fk_Situacao
                sitT2 = hab.Modulo12_2.Fk_Situacao
                sitT3 = hab.Modulo12_3.Fk_Situacao
        End Select

        ' Each entity is built from its key, and only Fk_Situacao is changed on it before saving.
        hdmT1 = New HabilitacoesRecorrenteDisciplinasModulo(modT1)
        hdmT1.Fk_Situacao = sitT1

        hdmT2 = New HabilitacoesRecorrenteDisciplinasModulo(modT2)
        hdmT2.Fk_Situacao = sitT2

        hdmT3 = New HabilitacoesRecorrenteDisciplinasModulo(modT3)
        hdmT3.Fk_Situacao = sitT3

        ' A slot that was never filled keeps key 0 from the empty template and is skipped. For
        ' example, at the Mais_11 level with Modulo11_2 empty, only two rows are saved.
        If modT1 <> 0 Then lMods.Add(hdmT1)
        If modT2 <> 0 Then lMods.Add(hdmT2)
        If modT3 <> 0 Then lMods.Add(hdmT3)
        lMods.BatchSave()
    End Sub

    ''' <summary>
    ''' Combines the student's record for the official course with records for every other course.
    ''' Official-course disciplines are added first, so they take precedence in the merge.
    ''' </summary>
    Function DaRegistosDaMatriculaHabilitacao2(ByVal matricula As DTOMatriculaNew) As List(Of DTOMenuMatriculaNew)
        Dim lMenus As New List(Of DTOMenuMatriculaNew)
        Dim ListaHabDiscRecorrenteDisciplinas As List(Of HabilitacoesRecorrenteDisciplina)
        Dim ListaHabDiscRecorrenteDisciplinasModulo As List(Of HabilitacoesRecorrenteDisciplinasModulo)

        Dim foundAlunoHab As HabilitacoesRecorrente
        Dim CursopkCurso As Integer
        Dim idTurma As Integer = matricula.FK_Turma

        'Dt Curso Preterito
        Dim CursoPreterito As Curso = New CursoServiceNew().DaCursoDaTurma(matricula.FK_Turma)
        'Dt Curso Oficial
        Dim CursoOficial As Curso = New CursoServiceNew().DaCursoOficial(CursoPreterito.CodigoInterno)
        ' When no official course exists, the key stays 0. The first query then looks for Fk_Curso
        ' = 0, and the second query takes every record whose course key is nonzero.
        CursopkCurso = 0

        If Not (CursoOficial Is Nothing) Then
            'Pk_Curso do Curso Oficial
            CursopkCurso = CursoOficial.Pk_Curso
        End If

        'Procura Histórico Recorrente
        foundAlunoHab = DB.Select().From(HabilitacoesRecorrente.Schema) _
        .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
        .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(CursopkCurso).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)().FirstOrDefault



        ' Without an official-course record, lMenus stays empty here and everything comes from the
        ' other courses.
        If Not (foundAlunoHab Is Nothing) Then
            ' soh ser recorrente possui histórico recorrente
            ListaHabDiscRecorrenteDisciplinas = DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).IsEqualTo(foundAlunoHab.Pk_HabilitacoesRecorrente).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList
            Dim DistinctListaDisc As IEnumerable(Of Integer) = Lists.Distinct(ListaHabDiscRecorrenteDisciplinas, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
            ListaHabDiscRecorrenteDisciplinasModulo = DB.Select() _
            .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
            .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(DistinctListaDisc).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList
            Dim ListaDisciplina As List(Of DTOMenuMatriculaNew) = GeraListaDisciplinas(matricula.PK_Matricula, ListaHabDiscRecorrenteDisciplinas, ListaHabDiscRecorrenteDisciplinasModulo, matricula.ListaDisciplinasMatricula)

            lMenus.AddRange(ListaDisciplina)

        End If

        ' Takes every record of the student for any course other than the official one, which may
        ' be several courses at once.
        Dim TurmaCursoPreterito As HabilitacoesRecorrenteCollection = DB.Select().From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
              .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsNotEqualTo(CursopkCurso).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)

        ' With no other-course records, the result holds only the official-course entries, or
        ' nothing.
        If TurmaCursoPreterito.Count = 0 Then
            Return lMenus
        End If

        ' Distinct record keys let a single IN query fetch the discipline rows of all those
        ' records.
        Dim DistinctListaCurso As IEnumerable(Of Integer) = Lists.Distinct(TurmaCursoPreterito, HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)

        ' The discipline rows of all other courses come back together in one list, which may
        ' repeat a discipline and group.
        ListaHabDiscRecorrenteDisciplinas = DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(DistinctListaCurso).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList

        Dim DistinctListaDix As IEnumerable(Of Integer) = Lists.Distinct(ListaHabDiscRecorrenteDisciplinas, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        ' The modules for all those discipline rows are fetched in one query and split per
        ' discipline inside GeraListaDisciplinas.
        ListaHabDiscRecorrenteDisciplinasModulo = DB.Select() _
            .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
            .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(DistinctListaDix).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList

        Dim ListaDisciplina2 As List(Of DTOMenuMatriculaNew) = GeraListaDisciplinas(matricula.PK_Matricula, ListaHabDiscRecorrenteDisciplinas, ListaHabDiscRecorrenteDisciplinasModulo, matricula.ListaDisciplinasMatricula)

        ' Each other-course entry is added only if no entry with the same discipline and group is
        ' already present. So the official course wins, and among the other courses the first in
        ' list order wins. For example, if the official record has 7/0 and another course has 7/0
        ' and 9/0, only 9/0 is added.
        For Each Menu2 As DTOMenuMatriculaNew In ListaDisciplina2

            Dim idDisciplina As Integer = Menu2.FK_Disciplina
            Dim idGrupo As Integer = Menu2.FK_GrupoOpcaoDisciplinar
            Dim idComp As Integer = Menu2.FK_Componente

            ' Encontra Menu
            Dim cx = lMenus.Find(Function(x) x.FK_Disciplina = idDisciplina And x.FK_GrupoOpcaoDisciplinar = idGrupo)
            If cx Is Nothing Then
                lMenus.Add(Menu2)
            End If

        Next

        Return lMenus
    End Function

    ''' <summary>
    ''' Builds one menu entry per record discipline row and places its modules into nine slots. It
    ''' differs from the loop in DaRegistosDaMatriculaHabilitacao in how it picks the text for a
    ''' zero grade and in its placement rule for discipline 810.
    ''' </summary>
    Private Function GeraListaDisciplinas(ByVal pkMatricula As Integer, ByVal habDisciplina As List(Of HabilitacoesRecorrenteDisciplina), ByVal habDModulos As List(Of HabilitacoesRecorrenteDisciplinasModulo), ByVal lDisciplinasMatric As List(Of DTODisciplinasMatriculaNew)) As List(Of DTOMenuMatriculaNew)
        Dim ls As New List(Of DTOMenuMatriculaNew)

        ' Loaded once per call so that abbreviation lookups inside the loop need no queries.
        Dim lSitMat As List(Of SituacaoMatricula) = New SituacaoMatriculaCollection().Load.GetList

        For Each hd As HabilitacoesRecorrenteDisciplina In habDisciplina

            Dim idDisciplina As Integer = hd.Fk_Disciplina
            Dim idGrupo As Integer = hd.Fk_GrupoOpcaoDisciplina
            Dim idDiscHab As Integer = hd.Pk_HabilitacoesRecorrenteDisciplinas

            ' The enrolment line for the same discipline and group supplies the line id, the turn
            ' number and the enrolment situation used below.
            Dim ldcm As DTODisciplinasMatriculaNew = lDisciplinasMatric.Find(Function(x) x.PK_Disciplina = idDisciplina And x.FK_GrupoOpcaoDisciplinar = idGrupo)

            Dim temNota As Boolean = True
            Dim numOfertaTurno As Integer = 0
            Dim FK_LinhaMatricula As Integer = 0

            If ldcm Is Nothing Then
                temNota = False
            Else
                FK_LinhaMatricula = ldcm.FK_LinhaMatricula
                Dim ofTurno As New OfertaTurno(ldcm.FK_OfertaTurno)
                numOfertaTurno = ofTurno.Numero
            End If


            ' The modules keep the order of habDModulos, and that order decides which slot each
            ' module fills.
            Dim lMods As List(Of HabilitacoesRecorrenteDisciplinasModulo) = habDModulos.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idDiscHab)
            Dim sxEmpty As New DTOMenuMatriculaModuloNew(0, 0, 0, #1/1/1900#, 0, "")

            Dim mod10_1 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod10_2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod10_3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_1 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim mod11_3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads2 As DTOMenuMatriculaModuloNew = sxEmpty.Clone
            Dim modads3 As DTOMenuMatriculaModuloNew = sxEmpty.Clone

            Dim ultimoIndice As Integer = lMods.Count - 1
            For i As Integer = 0 To ultimoIndice
                Dim nota As Double = lMods(i).Nota
                Dim nota2 As String = New UtilService().IfZeroReturnVal(nota, "")

                ' A zero grade is replaced by an abbreviation only when the enrolment line exists
                ' and its situation is 2, 3 or 4. Any other case keeps the text from
                ' IfZeroReturnVal.
                If lMods(i).Nota = 0 Then

                    If Not (ldcm Is Nothing) Then
                        Select Case (ldcm.FK_Situacao)
                            Case 2, 3, 4


                                Dim intSit As Integer = lMods(i).Fk_Situacao

                                ' The module's own situation takes priority, and the enrolment
                                ' line's situation is the fallback when the module has none.
                                If intSit = 0 Then
                                    intSit = ldcm.FK_Situacao
                                End If

                                ' An id not present in lSitMat makes Find return Nothing, and
                                ' reading Abreviatura then throws.
                                nota2 = lSitMat.Find(Function(y) y.Pk_SituacaoMatricula = intSit).Abreviatura

                        End Select

                    End If


                End If

                Dim m As New DTOMenuMatriculaModuloNew(lMods(i).Pk_HabilitacoesRecorrenteDisciplinasModulos, lMods(i).Fk_Modulo, lMods(i).Nota, lMods(i).DataNota, lMods(i).Fk_Situacao, nota2)

                ' For discipline 810, the first three modules by position fill mod10_1..mod10_3
                ' whatever the count, and any fourth or later module is not shown. For example,
                ' six modules fill only the mod10 slots. Every other discipline follows the count
                ' rule: three modules go to modads, six to mod10 then mod11, nine to all slots,
                ' and any other count leaves the slots empty.
                Select Case idDisciplina
                    Case 810
                        Select Case i
                            Case 0
                                mod10_1 = m
                            Case 1
                                mod10_2 = m
                            Case 2
                                mod10_3 = m

                        End Select

                    Case Else
                        Select Case True
                            Case ultimoIndice = 2 And i = 0
                                modads = m
                            Case ultimoIndice = 2 And i = 1
                                modads2 = m
                            Case ultimoIndice = 2 And i = 2
                                modads3 = m

                            Case ultimoIndice = 5 And i = 0
                                mod10_1 = m
                            Case ultimoIndice = 5 And i = 1
                                mod10_2 = m
                            Case ultimoIndice = 5 And i = 2
                                mod10_3 = m
                            Case ultimoIndice = 5 And i = 3
                                mod11_1 = m
                            Case ultimoIndice = 5 And i = 4
                                mod11_2 = m
                            Case ultimoIndice = 5 And i = 5
                                mod11_3 = m

                            Case ultimoIndice = 8 And i = 0
                                mod10_1 = m
                            Case ultimoIndice = 8 And i = 1
                                mod10_2 = m
                            Case ultimoIndice = 8 And i = 2
                                mod10_3 = m
                            Case ultimoIndice = 8 And i = 3
                                mod11_1 = m
                            Case ultimoIndice = 8 And i = 4
                                mod11_2 = m
                            Case ultimoIndice = 8 And i = 5
                                mod11_3 = m
                            Case ultimoIndice = 8 And i = 6
                                modads = m
                            Case ultimoIndice = 8 And i = 7
                                modads2 = m
                            Case ultimoIndice = 8 And i = 8
                                modads3 = m
                        End Select
                End Select
            Next

            ' Each discipline row produces one entry, including rows with no modules or no
            ' enrolment line. Callers that merge lists therefore have to remove duplicates
            ' themselves.
            ls.Add(New DTOMenuMatriculaNew(FK_LinhaMatricula, pkMatricula, hd.Fk_Disciplina, hd.Fk_GrupoOpcaoDisciplina, hd.Fk_Componente, hd.NomeDisciplina, numOfertaTurno, temNota, hd.ClassificacaoFinal, mod10_1, mod10_2, mod10_3, mod11_1, mod11_2, mod11_3, modads, modads2, modads3))

        Next
        Return ls
    End Function

End Class
End Namespace
